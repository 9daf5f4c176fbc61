' Builds and drives a dialog for editing one user record. Initialise sets the dialog size and
' titles, then creates the fields, data binder, business logic, controller and view, passing each
' this configuration so they can reach one another through it. ShowScreen clears the cached screen
' data, runs a first Refresh that loads the record, wires Enter and Escape to Save and Cancel, and
' only then marks the screen initialised. Refresh reloads controls when needed, reapplies
' permissions and state, and sets the subtitle and focus. Errors in either step go to
' SetAbortAndClose and are reported to the main form as critical.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels

Namespace DBUser.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View

		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic


		''' <summary>
		''' Created after Fields and BusinessLogic because its constructor attaches their events.
		''' </summary>
		Private _controller As Controller

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Stays False through the first Refresh, so RefreshControls clears the controls and takes
		''' the user ID from SpawnParameters.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
		''' <summary>
		''' Declared without a type, so it is Object and calls on it, such as ActiveControl, are
		''' late-bound.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				Return DialogForm
			End Get
		End Property
		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property
		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property
		Friend ReadOnly Property Fields As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property
		''' <summary>
		''' Matches the focused control by its name, not by reference to MainCancelButton.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property
		''' <summary>
		''' Resets the initialised and abort flags so a reused configuration starts clean. Each
		''' collaborator is built only when missing, so repeated calls keep the existing instances
		''' and the controller's handlers are not attached twice.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 570
			DialogHeight = 458
			ScreenName = "DBUser.Editor"
			ScreenTitle = "User"
			Try
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch scex As Common.Structures.ScreenDataException
				SetAbortAndClose(scex.ErrorType, scex.Message, Nothing, scex.ParameterText, scex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(19, Nothing, ex)
			Finally
				' Runs whether the abort came from either catch above or from a collaborator's
				' constructor setting the flag itself.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Applies the permission of each editable control, its label and the Save and Delete
		''' buttons; the Cancel button is left as created.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.CurrentLocationIDComboBox.ControlPermissions.ApplyPermissionType()
				.CurrentLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
				.DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
				.IsAccountManagerCheckBox.ControlPermissions.ApplyPermissionType()
				.IsAccountManagerCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
				.IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.UserInitialsTextBox.ControlPermissions.ApplyPermissionType()
				.UserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
				.UserNameTextBox.ControlPermissions.ApplyPermissionType()
				.UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
				.UserRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Events stay suppressed while the cached items are cleared; because IsInitialised is
			' still False here, the Refresh below reloads everything.
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.CurrentLocationIDComboBox_CACHEITEM = Nothing
			SCREENDATA.UserRoleIDComboBox_CACHEITEM = Nothing

			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			Refresh()
			' WinForms routes Enter to AcceptButton and Escape to CancelButton, so the keys act
			' like Save and Cancel.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
			DataBinder.SetControlInitialValues()
			' Set only after the first refresh, so later Refresh calls keep the controls of a clean
			' screen while the data stays valid.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded unless the screen is initialised and has no unsaved edits, so
				' Cancel's Refresh discards the edits. Invalid screen data forces a reload even then.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
				IsContentShowing = True
				' Permissions and state are recomputed on every refresh, not only on first show.
				_businessLogic.Main_RefreshControlPermissions(Global.CloudStreet.WinForms.Constants.UserInteractionType.OnRefresh)
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				_businessLogic.RefreshState()
				SelectInitialControl()
				If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch scex As Common.Structures.ScreenDataException
				SetAbortAndClose(scex.ErrorType, scex.Message, Nothing, scex.ParameterText, scex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(19, Nothing, ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function


		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Falls back to the first tab stop when no initial control has been chosen.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl Is Nothing Then
				SelectFirstControl()
			Else
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub


		Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control _
			 , ByVal isForward As Boolean)
			' Limits the move to tab stops, includes nested controls and wraps around at the end.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop; a NonMaskedTextBox landing
			' there has its selection reset.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub
	End Class

	''' <summary>
	''' Two read-only flags fixed at construction; _Add and _Edit are the backing fields of the
	''' auto-properties.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean)
			_Add = Add
			_Edit = Edit
		End Sub
	End Structure

End Namespace
