' Runs the "Add New Client" dialog. It builds the screen's Fields, DataBinder, BusinessLogic,
' Controller and View helpers, and passes each one this object so they can reach one another
' through its Friend properties. Initialise must run first and leaves IsInitialised False.
' ShowScreen then clears the cached data, calls Refresh to load the controls, and sets
' IsInitialised True. Refresh loads the controls through DataBinder, updates permissions and state
' through BusinessLogic, and sets focus. Any failure flags abort-and-close and is reported to the
' main form as a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main

Namespace Client.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		'Private Methods =========================================================

		Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

			' This cast runs before the Try, so a failed cast propagates out of Initialise instead
			' of setting the abort flag.
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			' Cleared so that the first Refresh, called from ShowScreen, takes the full reset path
			' in DataBinder.RefreshControls.
			IsInitialised = False

			ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 690

			ScreenName = "Client.Editor"
			ScreenTitle = "Add New Client"

			' Order matters: Controller's constructor reads Fields and BusinessLogic through this
			' object to attach handlers, so both must exist first. The Is Nothing guards make a
			' repeat Initialise reuse the existing helpers, so handlers are attached only once per
			' Configuration.
			Try

				If _fields Is Nothing Then _fields = New Fields(Me)

				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

				If _controller Is Nothing Then _controller = New Controller(Me)

				If _view Is Nothing Then _view = New View(Me)

			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub '(Initialise)


		''' <summary>
		''' Each field control and its label apply their own permission type; the cancel button is
		''' not in this list.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				.ClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.IsWWAgencyCheckBox.ControlPermissions.ApplyPermissionType()
				.IsWWAgencyCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.Address1TextBox.ControlPermissions.ApplyPermissionType()
				.Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
				.Address2TextBox.ControlPermissions.ApplyPermissionType()
				.Address2TextBox_Label.ControlPermissions.ApplyPermissionType()
				.Address3TextBox.ControlPermissions.ApplyPermissionType()
				.Address3TextBox_Label.ControlPermissions.ApplyPermissionType()
				.CountryTextBox.ControlPermissions.ApplyPermissionType()
				.CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CountyTextBox.ControlPermissions.ApplyPermissionType()
				.CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
				.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
				.FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.HomePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.HomePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.LastNameTextBox.ControlPermissions.ApplyPermissionType()
				.LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MobilePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.MobilePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
				.OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PostcodeTextBox.ControlPermissions.ApplyPermissionType()
				.PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.TitleIDComboBox.ControlPermissions.ApplyPermissionType()
				.TitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.TownTextBox.ControlPermissions.ApplyPermissionType()
				.TownTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ClientTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClientTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With

		End Sub '(ApplyInitialPermissions)


		Public Overrides Sub ShowScreen()

			' The cached client row and the title list are cleared with events suppressed;
			' RefreshControls rebuilds the title list from the data layer.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing

			SCREENDATA.TitleIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so Refresh reloads every control and fills a new
			' client from the spawn parameters.
			Refresh()

			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

			_dataBinder.SetControlInitialValues()

			' Set last; from now on, Refresh reloads controls only when the binder is dirty or
			' SCREENDATA is invalid.
			IsInitialised = True

		End Sub '(ShowScreen)


		Public Overrides Sub Refresh()

			Try

				' Reloads when the screen is not yet initialised, when the binder is dirty, or
				' when SCREENDATA is invalid. Example: IsInitialised True, IsDirty False and
				' IsValid True give Not (True And True) = False OrElse Not True = False, so the
				' controls are left as they are.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
				   Not SCREENDATA.IsValid() Then

					_dataBinder.RefreshControls()

				End If

				IsContentShowing = True

				' Permissions and state are refreshed only after the controls hold their values;
				' focus is placed after that.
				_businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Unspecified)

				_businessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub '(Refresh)


		''' <summary>
		''' Builds a new layout panel from the View on each call.
		''' </summary>
		Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

			Return _view.CreateScreen()

		End Function '(GetScreenView)


		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub '(KeyDown)


		''' <summary>
		''' Falls back to the first tab stop when no initial control has been set.
		''' </summary>
		Public Overrides Sub SelectInitialControl()

			If InitialControl IsNot Nothing Then

				InitialControl.Focus()
				InitialControl.Select()

			Else

				SelectFirstControl()

			End If

		End Sub '(SelectInitialControl)


		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

			' Moves only between tab-stop controls, including nested ones, and wraps past either
			' end.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub '(SelectNextControl)


		Friend Sub SelectFirstControl()

			' Starting from the form itself makes the first control in tab order the target. A
			' NonMaskedTextBox that gains focus this way has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

		End Sub '(SelectFirstControl)


		'Properties ==============================================================

		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		''' <summary>
		''' Defaults are to close after a save and not to reset; nothing in this file changes them.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False


		'Read-only Properties ====================================================

		Friend ReadOnly Property Screen As Object
			Get
				' Typed as Object, so calls such as SelectNextControl and ActiveControl on it are
				' late-bound and resolved on the dialog form at run time.
				Return DialogForm
			End Get
		End Property '(Screen)


		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property '(BusinessLogic)


		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property '(DataBinder)


		Friend ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property '(Fields)


		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's Name is exactly "CancelButton".
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property


		'Private Variables =======================================================

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller


	End Class '(Configuration)


	''' <summary>
	''' An immutable set of three flags fixed by the constructor; a default State has all three
	''' False.
	''' </summary>
	Public Structure State

		'Constructor =============================================================

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasSalesOrderID As Boolean)

			_Add = Add
			_Edit = Edit
			_HasSalesOrderID = HasSalesOrderID

		End Sub '(New)


		'Properties ==============================================================

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasSalesOrderID As Boolean


	End Structure '(State)

End Namespace '(QUAVIRA.Main.Screens.Client.Editor)
