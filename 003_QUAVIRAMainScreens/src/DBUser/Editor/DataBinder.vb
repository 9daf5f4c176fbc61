' Moves one user record between the data layer and the editor's fields. RefreshControls loads the
' record into SCREENDATA.CacheItem, fills hidden values and visible controls from it, loads the
' location and role lists, and sets defaults for a new user. Main_Save sends the field values to
' DBUser.Save and adopts the returned ID; Delete removes the user by ID. Data-layer failures
' during loading are thrown as ScreenDataException, which Configuration.Refresh catches.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DBUser.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Cleared after each refresh and each successful save; Configuration.Refresh skips
		''' reloading an initialised screen while it is True.
		''' </summary>
		Public Property IsDirty As Boolean = False
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub
		''' <summary>
		''' With no DBUserID, CacheItem is set to Nothing, which is why every read from it below is
		''' guarded by DBUserID.HasValue. A failed load, or one that does not return exactly one
		''' row, throws.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .DBUserID.HasValue Then
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(.DBUserID)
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
				' The Finally restores the flag even when a load throws.
				WFSV.IsSuppressEvents = True
				Try
				' Only the first refresh clears the fields and takes the ID from the spawn
				' parameters; later refreshes keep the current DBUserID, such as the one a save
				' returned.
				If Not _cfg.IsInitialised Then
					'Prevents Validation Errors
					.DBUserID = Nothing
					.HasTwoFactor = False
					.IsSingleSignOn = False
					.PrevDBUserID = Nothing
					.PrevEmailAddress = Nothing
					.CurrentLocationIDComboBox.SelectedValue = Nothing
					.DisplayNameTextBox.Value = Nothing
					.EmailAddressTextBox.Value = Nothing
					.IsAccountManagerCheckBox.IsChecked = False
					.IsActiveCheckBox.IsChecked = False
					.OfficePhoneTextBox.Value = Nothing
					.UserInitialsTextBox.Value = Nothing
					.UserNameTextBox.Value = Nothing
					.UserRoleIDComboBox.SelectedValue = Nothing
					.IsWebUser = False
					.DBUserID = _cfg.SpawnParameters.DBUserID
				End If
				LoadScreenData()
				' Leaves early when the configuration is already marked to abort.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				If .DBUserID.HasValue Then .HasTwoFactor = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.HASTWOFACTOR), Boolean?)
				' A new user defaults to no two-factor only on the first refresh; later refreshes
				' keep the current value.
				If Not .DBUserID.HasValue Then If Not _cfg.IsInitialised Then .HasTwoFactor = False
				If .DBUserID.HasValue Then .IsSingleSignOn = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISSINGLESIGNON), Boolean?)
				If .DBUserID.HasValue Then .PrevDBUserID = CType(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUser.Fields.DBUSERID), Integer?)
				' The Prev values keep the ID and email as loaded, separate from the editable text
				' box.
				If .DBUserID.HasValue Then .PrevEmailAddress = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.EMAILADDRESS), String)

				SCREENDATA.CurrentLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(True, False, True, True, False, True, True, False)
				If Not SCREENDATA.CurrentLocationIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CurrentLocationIDComboBox_CACHEITEM)
				' The list is bound before SelectedValue is set, so the stored location ID can
				' match an item.
				.CurrentLocationIDComboBox.Initialize(SCREENDATA.CurrentLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
				If .DBUserID.HasValue Then .CurrentLocationIDComboBox.SelectedValue = CType(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID), Integer?)
				If .DBUserID.HasValue Then .DisplayNameTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.DISPLAYNAME), String)
				If .DBUserID.HasValue Then .EmailAddressTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.EMAILADDRESS), String)
				If .DBUserID.HasValue Then .IsAccountManagerCheckBox.IsChecked = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISACCOUNTMANAGER), Boolean?)
				If Not .DBUserID.HasValue Then If Not _cfg.IsInitialised Then .IsAccountManagerCheckBox.IsChecked = False
				If .DBUserID.HasValue Then .IsActiveCheckBox.IsChecked = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISACTIVE), Boolean?)
				' New-user defaults on the first load only: not an account manager, active.
				If Not .DBUserID.HasValue Then If Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
				If .DBUserID.HasValue Then .OfficePhoneTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.OFFICEPHONE), String)
				If .DBUserID.HasValue Then .UserInitialsTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.USERINITIALS), String)
				If .DBUserID.HasValue Then .UserNameTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUser.Fields.USERNAME), String)

				SCREENDATA.UserRoleIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(True, Nothing, False)
				If Not SCREENDATA.UserRoleIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.UserRoleIDComboBox_CACHEITEM)
				.UserRoleIDComboBox.Initialize(SCREENDATA.UserRoleIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DBUserRole.Fields.USERROLEID, Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)
				If .DBUserID.HasValue Then .UserRoleIDComboBox.SelectedValue = CType(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUser.Fields.USERROLEID), Integer?)
				If .DBUserID.HasValue Then .IsWebUser = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISWEBUSER), Boolean?)
				' For a new user, IsWebUser follows the chosen role through a separate query: with
				' role 3 selected, role 3 is fetched and its ISWEBUSER flag used. On the first
				' refresh the role was just cleared, so this is skipped and IsWebUser stays False.
				If Not .DBUserID.HasValue Then If .UserRoleIDComboBox.SelectedValue.HasValue Then .IsWebUser = DirectCast(RENNONOR.DataLayer.DBUserRole.Get(False, .UserRoleIDComboBox.SelectedValue), Framework.CacheItem).GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUserRole.Fields.ISWEBUSER)
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				' Not reached when a load throws, so IsDirty keeps its value in that case.
				IsDirty = False
			End With
		End Sub

		''' <summary>
		''' Hook called by ShowScreen after the first Refresh; it currently sets nothing.
		''' </summary>
		Public Sub SetControlInitialValues()
		End Sub

		Public Function GetScreenSubTitle() As String
			With _cfg.Fields
				Return CStr(.DisplayNameTextBox.Value)

			End With
		End Function

		''' <summary>
		''' Shows any collected messages in one box, joined by line breaks, and returns True only
		''' when there are none.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim userErrorMsg As New List(Of String)
				If userErrorMsg.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, userErrorMsg), False)
				Return userErrorMsg.Count = 0
			End With
		End Function

		''' <summary>
		''' A DBUserID of Nothing is passed for a new user. On success the returned ID is adopted,
		''' so the next refresh reloads the saved row. On failure only non-validation errors are
		''' logged, but the message is always shown. The row-version flag is copied in both cases.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim pr As Framework.ProcResult = RENNONOR.DataLayer.DBUser.Save(.DBUserID, CStr(.DisplayNameTextBox.Value), CStr(.EmailAddressTextBox.Value), .IsActiveCheckBox.IsChecked, CStr(.OfficePhoneTextBox.Value), CStr(.UserInitialsTextBox.Value), CStr(.UserNameTextBox.Value), .UserRoleIDComboBox.SelectedValue, .HasTwoFactor, .CurrentLocationIDComboBox.SelectedValue, .IsAccountManagerCheckBox.IsChecked)
				If pr.Success Then
					.DBUserID = pr.ReturnValue
					IsDirty = False
				Else
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					MessageBoxHelper.ShowOK(pr.UserErrorMessage(), False)
				End If
				_cfg.HasRowVersionValidation = pr.HasRowVersionValidation
				Return pr.Success
			End With
		End Function

		''' <summary>
		''' Follows the same failure handling as Main_Save; the fields are left unchanged on
		''' success.
		''' </summary>
		Public Function Delete() As Boolean
			Dim pr As Framework.ProcResult = RENNONOR.DataLayer.DBUser.Delete(_cfg.Fields.DBUserID)
			If pr.Success Then
				Return True
			Else
				If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
				MessageBoxHelper.ShowOK(pr.UserErrorMessage(), False)
				Return False
			End If
		End Function

	End Class
End Namespace
