Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels

Namespace Contact.Editor

	''' <summary>
	''' Owns the fields, data binder, business logic, controller and view of the dialog, and drives
	''' Initialise, ShowScreen and Refresh.
	''' </summary>
	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		''' <summary>
		''' The five parts are created lazily in Initialise, and nothing in this class clears them
		''' afterwards.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' False from the start of Initialise until the end of ShowScreen; Refresh reads it to
		''' decide whether to reload the controls.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
		''' <summary>
		''' Declared without a type, so it is Object, and member calls through it such as
		''' ActiveControl and SelectNextControl are bound at run time against the dialog form.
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
				' DirectCast throws if the base class's _fields holds anything other than this
				' screen's Fields type.
				Return DirectCast(_fields, Fields)
			End Get
		End Property
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's Name is exactly "CancelButton".
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			' Flags are reset first so that an abort or initialised state from an earlier opening
			' does not carry over; the dialog is then sized 520 by 617.
			IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 520
			DialogHeight = 617
			ScreenName = "Contact.Editor"
			ScreenTitle = "TITLE"
			Try
				' Each part is built only when it is missing, so a repeated Initialise keeps the
				' existing instances and their handlers, and only resets flags and settings.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch scex As Common.Structures.ScreenDataException
				' A ScreenDataException passes on its own error type and messages; any other
				' exception is reported as error type 19 with the exception attached.
				SetAbortAndClose(scex.ErrorType, scex.Message, Nothing, scex.ParameterText, scex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(19, Nothing, ex)
			Finally
				' Runs whether or not an exception occurred, and reports the screen as critical
				' only when the abort flag ended up set.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Applies permissions to Save, Delete and every label and input pair; the Cancel button is
		''' not in the list.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
				.FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
				.HomePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.HomePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
				.LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.LastNameTextBox.ControlPermissions.ApplyPermissionType()
				.MobilePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MobilePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.PositionTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PositionTextBox.ControlPermissions.ApplyPermissionType()
				.TitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.TitleIDComboBox.ControlPermissions.ApplyPermissionType()
				.IsInvoiceContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsInvoiceContactCheckBox.ControlPermissions.ApplyPermissionType()
				.IsKeyContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsKeyContactCheckBox.ControlPermissions.ApplyPermissionType()
				.IsStatementContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsStatementContactCheckBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Cached rows and lists are dropped with events suppressed; Refresh reloads them, as
			' IsInitialised is still False.
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.TitleIDComboBox_CACHEITEM = Nothing
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			' Refresh runs while IsInitialised is still False, so it always reloads the controls.
			' Only afterwards are Enter and Esc bound to Save and Cancel, the initial values set
			' and the flag raised.
			Refresh()
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
			DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Reloads unless all three hold: the screen is initialised, the binder is not
				' dirty, and SCREENDATA is valid. For example, after ShowScreen with no edits and
				' valid data the reload is skipped, but with unsaved edits it reloads. IsValid is
				' only evaluated when the first part is False.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
				IsContentShowing = True
				' After any reload, permissions, subtitle, state and focus are refreshed in that
				' order on every call.
				_businessLogic.Main_RefreshControlPermissions(Global.CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				_businessLogic.RefreshState()
				SelectInitialControl()
				' The main menu is refreshed only when the IsRefreshMenuCount flag is on.
				If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch scex As Common.Structures.ScreenDataException
				SetAbortAndClose(scex.ErrorType, scex.Message, Nothing, scex.ParameterText, scex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(19, Nothing, ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' A new layout is built on each call, so Initialise must have created _view first.
		''' </summary>
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			' With no InitialControl set, focus goes to the first tab stop instead.
			If InitialControl Is Nothing Then
				SelectFirstControl()
			Else
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
			' Moves only among tab stops, includes nested children, and wraps around past the last
			' control.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself picks its first tab-stop control; if that is a
			' NonMaskedTextBox, its selection is then reset.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub
	End Class

End Namespace
