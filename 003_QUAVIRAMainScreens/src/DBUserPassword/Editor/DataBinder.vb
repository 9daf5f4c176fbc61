Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DBUserPassword.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Configuration.Refresh reloads the controls whenever this is True. RefreshControls and a
		''' successful Main_Save set it back to False.
		''' </summary>
		Public Property IsDirty As Boolean = False
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' The user's row gives the user name shown; the fetch must return exactly one row.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .DBUserID.HasValue Then
					' Either exception propagates to the catch in Configuration.Refresh, which
					' marks the screen to abort and close.
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(.DBUserID)
					If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci)
					If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True)
					SCREENDATA.CacheItem = ci
				Else
					' With no user ID the cache is cleared, so SCREENDATA.IsValid stays False and
					' every Refresh reloads.
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed so that setting values does not fire the TextChanged
				' handlers the Controller attached. The Finally lifts the suppression even when
				' LoadScreenData throws.
				WFSV.IsSuppressEvents = True
				Try
				' Only the first load clears the boxes and takes DBUserID from the spawn
				' parameters. Later refreshes keep the typed passwords and the current DBUserID.
				If Not _cfg.IsInitialised Then
					.DBUserID = Nothing
					.UserNameTextBox.Value = Nothing
					.Enter_Current_PasswordTextBox.Value = Nothing
					.UserPasswordTextBox.Value = Nothing
					.Confirm_New_PasswordTextBox.Value = Nothing
					.DBUserID = _cfg.SpawnParameters.DBUserID
				End If
				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					' Returning here skips the IsDirty reset at the end.
					Exit Sub
				End If
				' Without a user ID, the user name keeps its earlier value, which is Nothing after
				' a first load.
				If .DBUserID.HasValue Then .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.USERNAME)
				' The header subtitle mirrors the user name shown in the box.
				.HeaderPanelSubTitleLabel.Caption = .UserNameTextBox.Value
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
			' Configuration.SelectInitialControl focuses this control on later refreshes.
			_cfg.InitialControl = _cfg.Fields.Enter_Current_PasswordTextBox
		End Sub

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim userErrorMsg As New List(Of String)
				If userErrorMsg.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, userErrorMsg), False)
				Return userErrorMsg.Count = 0
			End With
		End Function

		''' <summary>
		''' Stores the new password against the user (the procedure checks its length and reuse and clears
		''' the temporary password); the login itself is changed afterwards by Main_PostSave_Action.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' The new password is passed as a string together with the user ID and the current
				' user's ID.
				Dim pr As Framework.ProcResult = RENNONOR.DataLayer.DBUserPassword.Save(.DBUserID, CStr(.UserPasswordTextBox.Value), WFSV.CurrentUser.UserID)
				If pr.Success Then
					' The procedure's return value replaces DBUserID for later loads.
					.DBUserID = pr.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but the user's error message is
					' shown for every failure.
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					MessageBoxHelper.ShowOK(pr.UserErrorMessage(), False)
				End If
				' This flag is copied from the result whether or not the save succeeded.
				_cfg.HasRowVersionValidation = pr.HasRowVersionValidation
				Return pr.Success
			End With
		End Function

	End Class
End Namespace
