' Ties the product price editor together and holds its settings. Initialise sets the dialog size
' and titles, then creates the fields, data binder, business logic, controller and view once each.
' The order matters because later parts receive this configuration and reach the earlier ones
' through it. ShowScreen refreshes, assigns the Enter and Esc buttons, sets the initial values and
' marks the screen initialised. Refresh reloads controls only when needed, then recomputes
' permissions, subtitle and state and places focus.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Utilities
Imports QUAVIRA.Common.Structures


Namespace ProductPrice.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		''' <summary>
		''' False until ShowScreen finishes; while it is False, Refresh reloads the controls.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		Public Overloads Property SpawnParameters As SpawnParameters

		''' <summary>
		''' By default a successful save closes the dialog instead of reloading it.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' Typed as Object, so calls such as ActiveControl and SelectNextControl are resolved
		''' late-bound.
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

		Friend Overloads ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
			' Set spawn parameters
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			' Forces the next Refresh to reload the controls.
			IsInitialised = False

			ClearAbortAndClose()

			DialogWidth = 520
			DialogHeight = 284

			ScreenName = "ProductPrice.Editor"
			ScreenTitle = "Product Price"

			Try
				' Each part is created only if missing, so re-initialising reuses existing ones.
				' The Controller must come after Fields and BusinessLogic because its constructor
				' hooks their events.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
				.ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ClientTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClientTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StockTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' SCREENDATA.CacheItem cleared to prevent this SCREENDATA from being cached on this screen

			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			WFSV.IsSuppressEvents = False

			Refresh()

			' Set the accept/cancel buttons before setting control initial values
			DirectCast(DialogForm, Form).AcceptButton = (Fields.MainSaveButton.ButtonControl)
			DirectCast(DialogForm, Form).CancelButton = (Fields.MainCancelButton.ButtonControl)

			_dataBinder.SetControlInitialValues()

			' Set last, so the Refresh call above still reloads the controls.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				With Fields
					' Controls are reloaded when the screen is not yet initialised, has pending
					' edits, or its screen data is no longer valid; otherwise the current values
					' stay.
					If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
					IsContentShowing = True
					' Button permissions must be computed before RefreshState resets and applies
					' them.
					_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Load)
					.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()
					_businessLogic.RefreshState()
					SelectInitialControl()
					If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				End With
			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return (_view.CreateScreen)
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			' Default to first control if none specified
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' With wrap on, moving forward from the last tab stop returns to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			' Special handling to select first text in textbox
			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
		End Sub

	End Class
End Namespace
