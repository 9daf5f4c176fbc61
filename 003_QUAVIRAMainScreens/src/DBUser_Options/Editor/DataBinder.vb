Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DBUser_Options.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set by the three toggle handlers, and cleared after each reload and after a successful
		''' save.
		''' </summary>
		Public Property IsDirty As Boolean = False
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' The user's row holds the options; it must be found, exactly once.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .DBUserID.HasValue Then
					' A failed read or any row count other than one throws, which the Refresh
					' handler turns into abort-and-close.
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(.DBUserID)
					If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci)
					If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True)
					SCREENDATA.CacheItem = ci
				Else
					' Without a user id the cache is cleared and the checkboxes keep their current
					' values.
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				Try
				' The id comes from the spawn parameters only before initialisation, so later
				' refreshes keep the current id.
				If Not _cfg.IsInitialised Then .DBUserID = _cfg.SpawnParameters.DBUserID
				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				' The values are set while events are suppressed, so the toggle handlers return
				' early and do not mark the dialog dirty.
				If .DBUserID.HasValue Then
					.IsAutoCollapseLeftMenuCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSELEFTMENU)
					.IsAutoCollapseFilterPanelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)
					.HasChangeLogCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.HASCHANGELOG)
					.HeaderPanelSubTitleLabel.Caption = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.DISPLAYNAME)
				End If
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function Main_PreSave() As Boolean
			Return True
		End Function

		''' <summary>
		''' Stores the options and applies the two collapse settings to this session at once.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' The three checkbox values are passed as read from the controls, together with
				' the loaded user id.
				Dim pr As Framework.ProcResult = RENNONOR.DataLayer.DBUser_Options.Save(.DBUserID, .IsAutoCollapseLeftMenuCheckBox.IsChecked, .IsAutoCollapseFilterPanelCheckBox.IsChecked, .HasChangeLogCheckBox.IsChecked)
				If pr.Success Then
					IsDirty = False
					' GetValueOrDefault turns an unset checkbox into False for the session
					' settings.
					WFSV.IsAutoCollapseLeftMenu = .IsAutoCollapseLeftMenuCheckBox.IsChecked.GetValueOrDefault
					WFSV.IsAutoCollapseFilterPanel = .IsAutoCollapseFilterPanelCheckBox.IsChecked.GetValueOrDefault
				Else
					' Only non-validation failures are logged, but the user message is shown for
					' every failure.
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					MessageBoxHelper.ShowOK(pr.UserErrorMessage(), False)
				End If
				' Recorded on both success and failure.
				_cfg.HasRowVersionValidation = pr.HasRowVersionValidation
				Return pr.Success
			End With
		End Function

	End Class
End Namespace
