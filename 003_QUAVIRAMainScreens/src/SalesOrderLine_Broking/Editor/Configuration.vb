' Drives a dialog for editing a broking sales order line. Initialise creates each collaborator
' once (Fields, CustomMethods, DataBinder, BusinessLogic, Controller, View), passing this
' configuration to each, then runs custom initialisation. ShowScreen clears two cached selections,
' refreshes, binds Enter and Escape to the save and cancel buttons, loads initial values and only
' then sets IsInitialised. Refresh uses that flag to decide whether to rebind controls and whether
' to run PostInitialise. Controller wires control events to BusinessLogic handlers, so
' BusinessLogic and Fields must exist before it is built. Any failure during Initialise or Refresh
' is turned into an abort-and-close and reported to the main form.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Layout.Panels

Namespace SalesOrderLine_Broking.Editor
	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

#Region "Constructor"

#Region "Declarations"

		''' <summary>
		''' Each of these is created lazily in Initialise and kept afterwards, so calling Initialise
		''' again reuses the same instances.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#End Region

#Region "Properties"

		''' <summary>
		''' Stays False until ShowScreen has finished; while False, Refresh always rebinds controls
		''' and runs PostInitialise.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' Typed as Object, so Screen.ActiveControl and Screen.SelectNextControl below are resolved
		''' late, at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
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
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True only when the focused control's Name is exactly "CancelButton".
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#End Region

#Region "Initialise"

		Public Overrides Sub Initialise(spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)

			SpawnParameters = spawnParams

			' Reset here so that the next Refresh treats the screen as not yet shown.
			IsInitialised = False

			' Clears any earlier abort so the check in Finally reflects only this run.
			ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 690

			ScreenName = "SalesOrderLine_Broking.Editor"
			ScreenTitle = "Sales Order Line (Broking)"

			Try

				' Controller's constructor reads config.Fields and config.BusinessLogic to attach
				' handlers. Both must therefore already exist, and this order keeps that true. The
				' Is Nothing guards also stop handlers from being attached a second time on a
				' repeat Initialise.
				If Fields Is Nothing Then _fields = New Fields(Me)

				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

				If _controller Is Nothing Then _controller = New Controller(Me)

				If _view Is Nothing Then _view = New View(Me)

				_customMethods.Initialise()

			Catch SDE As ScreenDataException

				' A ScreenDataException already carries the error type and user-facing text, which
				' are passed through; any other exception is passed whole with code 19.
				SetAbortAndClose(SDE.ErrorType, SDE.Message, Nothing, SDE.ParameterText, SDE.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(19, Nothing, ex)

			Finally

				' Runs on every path, so an abort set by either Catch reaches the main form.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

			End Try

		End Sub

#End Region

#Region "Apply Initial Permissions"

		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
				.BatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.BrokingItemPriceTextBox.ControlPermissions.ApplyPermissionType()
				.BrokingItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.BrokingLinePriceTextBox.ControlPermissions.ApplyPermissionType()
				.BrokingLinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
				.ExtraQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ItemListPriceTextBox.ControlPermissions.ApplyPermissionType()
				.ItemListPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
				.ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
				.ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.LinePriceTextBox.ControlPermissions.ApplyPermissionType()
				.LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StockQtyTextBox.ControlPermissions.ApplyPermissionType()
				.StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.TotalOutstandingQtyTextBox.ControlPermissions.ApplyPermissionType()
				.TotalOutstandingQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.DispatchLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.DispatchLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ProductIDComboBox.ControlPermissions.ApplyPermissionType()
				.ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.SaleByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
				.SaleByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

#End Region

#Region "Show Screen"

		Public Overrides Sub ShowScreen()

			' The two cache items are cleared while IsSuppressEvents is True, and the flag is
			' restored before Refresh runs.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False at this point, so Refresh rebinds the controls and runs
			' PostInitialise.
			Refresh()

			' Pressing Enter activates the save button and pressing Escape activates the cancel
			' button on the dialog.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

			DataBinder.SetControlInitialValues()

			IsInitialised = True

		End Sub

#End Region

#Region "Refresh"

		Public Overrides Sub Refresh()

			Try

				' Rebinds unless the screen is initialised, not dirty and SCREENDATA is valid. For
				' example, if the screen is initialised, clean and valid, the displayed values are
				' kept. If it is initialised but dirty, or SCREENDATA is invalid, the controls are
				' rebound.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

				IsContentShowing = True

				If Not IsInitialised Then

					' Runs only on the first Refresh. A result with a message becomes a
					' ScreenDataException, which the Catch below turns into an abort.
					CustomMethodResult = _customMethods.PostInitialise

					If CustomMethodResult.HasMessage Then Throw New ScreenDataException(CustomMethodResult)

				End If

				' Permissions, subtitle, state, focus and traffic light are reapplied on every
				' Refresh, including refreshes that skip rebinding.
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Show)

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()

				SelectInitialControl()

				_businessLogic.ApplyTrafficLight()

				' The main form's menu items are refreshed only when RENNONOR.IsRefreshMenuCount
				' is set.
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch SDE As ScreenDataException

				SetAbortAndClose(SDE.ErrorType, SDE.Message, Nothing, SDE.ParameterText, SDE.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(19, Nothing, ex)

			Finally

				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

			End Try

		End Sub

#End Region

#Region "Get Screen View"

		Public Overrides Function GetScreenView() As LayoutPanel
			' The layout is built by View, which was created in Initialise, so this relies on
			' Initialise having run first.
			Return _view.CreateScreen()
		End Function

#End Region

#Region "Key Down"

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub

#End Region

#Region "Routines"

		''' <summary>
		''' Focuses InitialControl when one is set; otherwise focus falls back to the first tab stop
		''' on the dialog.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Because wrap is True, moving forward from the last tab stop returns to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that
			' receives focus then has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End Sub

#End Region

	End Class

#Region "State"

	''' <summary>
	''' Immutable once constructed; all three flags are fixed by the constructor.
	''' </summary>
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property IsConfirmedOrCancelled As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean, IsConfirmedOrCancelled As Boolean)

			Me.Add = Add
			Me.Edit = Edit
			Me.IsConfirmedOrCancelled = IsConfirmedOrCancelled

		End Sub

	End Structure

#End Region

#Region "Controller"

	''' <summary>
	''' Keeps no reference to config; the handlers stay attached to the Fields controls for as long
	''' as those controls exist.
	''' </summary>
	Public Class Controller
		Public Sub New(config As Configuration)

			With config

				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				' Most editable inputs get both TextChanged and Validated handlers. NotesTextBox
				' has only TextChanged, and the product combo box reacts to SelectedValueChanged.
				AddHandler .Fields.BatchQtyTextBox.TextChanged, AddressOf .BusinessLogic.BatchQtyTextBox_TextChanged
				AddHandler .Fields.BatchQtyTextBox.Validated, AddressOf .BusinessLogic.BatchQtyTextBox_Validated
				AddHandler .Fields.BrokingItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.BrokingItemPriceTextBox_TextChanged
				AddHandler .Fields.BrokingItemPriceTextBox.Validated, AddressOf .BusinessLogic.BrokingItemPriceTextBox_Validated
				AddHandler .Fields.ExtraQtyTextBox.TextChanged, AddressOf .BusinessLogic.ExtraQtyTextBox_TextChanged
				AddHandler .Fields.ExtraQtyTextBox.Validated, AddressOf .BusinessLogic.ExtraQtyTextBox_Validated
				AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
				AddHandler .Fields.ItemPriceTextBox.Validated, AddressOf .BusinessLogic.ItemPriceTextBox_Validated
				AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
				AddHandler .Fields.ItemQtyTextBox.Validated, AddressOf .BusinessLogic.ItemQtyTextBox_Validated
				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
				AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
			End With
		End Sub
	End Class

#End Region

End Namespace
