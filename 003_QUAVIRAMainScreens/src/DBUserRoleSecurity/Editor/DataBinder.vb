Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DBUserRoleSecurity.Editor
	''' <summary>
	''' Moves one role permission row between the data layer and the Fields controls, and sends the
	''' chosen permission back on save.
	''' </summary>
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' The permission row must be found, exactly once.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				' Without an ID nothing is fetched and the cached row is cleared, so the controls
				' keep the blank values set earlier.
				If .UserRoleSecurityID.HasValue Then
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity.Get(.UserRoleSecurityID)
					' A failed fetch throws, and so does a result other than exactly one row.
					' Configuration.Refresh catches the exception and closes the screen.
					If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci)
					If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True)
					SCREENDATA.CacheItem = ci
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed so that setting control values does not run the combo's
				' change handler. The Finally block turns events back on even when a load throws.
				WFSV.IsSuppressEvents = True
				Try
				' Only the first load takes the ID from SpawnParameters; later refreshes reload
				' the same ID.
				If Not _cfg.IsInitialised Then
					.UserRoleSecurityID = _cfg.SpawnParameters.UserRoleSecurityID
					.UserRoleNameTextBox.Value = Nothing
					.SecurityGroupNameTextBox.Value = Nothing
					.PermissionTypeIDComboBox.SelectedValue = Nothing
				End If
				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' The permission list is loaded and bound before the selected value is set below,
				' so that value can match an item in the list.
				SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PermissionType.Get()
				If Not SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM)
				.PermissionTypeIDComboBox.Initialize(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPEID, Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPENAME)

				If .UserRoleSecurityID.HasValue Then
					.UserRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUserRoleSecurity_List.Fields.USERROLENAME)
					.SecurityGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME)
					.PermissionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPEID)
				End If
				.HeaderPanelSubTitleLabel.Caption = .UserRoleNameTextBox.Value
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				' This is skipped if anything above throws, so IsDirty is cleared only after a
				' complete load.
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim userErrorMsg As New List(Of String)
				If userErrorMsg.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, userErrorMsg), False)
				' Nothing is added to the list, so this returns True and shows no message.
				Return userErrorMsg.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim pr As Framework.ProcResult = RENNONOR.DataLayer.DBUserRoleSecurity.Save(.PermissionTypeIDComboBox.SelectedValue, .UserRoleSecurityID)
				If pr.Success Then
					IsDirty = False
				Else
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					MessageBoxHelper.ShowOK(pr.UserErrorMessage(), False)
				End If
				' The row-version flag is copied whether or not the save succeeded.
				_cfg.HasRowVersionValidation = pr.HasRowVersionValidation
				Return pr.Success
			End With
		End Function

	End Class
End Namespace
