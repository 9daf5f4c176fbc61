' Sets up the "Add Client Price" dialog and ties its parts together: Initialise creates the
' fields, custom methods, data binder, business logic, controller and view, handing each this
' configuration so they share its state. ShowScreen clears the cached screen data, runs Refresh,
' wires the dialog's Enter and Esc buttons and only then marks the screen initialised. Refresh
' rebinds controls when needed, reapplies permissions and state, and moves focus to the starting
' control. Initialise must run before ShowScreen, and the first Refresh has to see IsInitialised
' as False so the binder clears the fields and applies the spawn defaults.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace ClientPrice.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Private _customMethods As CustomMethods

		Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			' Reset so the Refresh inside ShowScreen always rebinds, and the binder clears every
			' field and takes defaults from the spawn parameters.
			IsInitialised = False

			' Clears any earlier abort, so the check in Finally reflects only failures from this
			' run.
			ClearAbortAndClose()

			MyBase.DialogWidth = 620
			MyBase.DialogHeight = 284

			MyBase.ScreenName = "ClientPrice.Editor"
			MyBase.ScreenTitle = "Add Client Price"

			Try

				' Each helper is built only when missing, so calling Initialise again keeps the
				' existing instances and their state.
				If Me._fields Is Nothing Then
					Me._fields = New Fields(Me)
				End If

				If Me._customMethods Is Nothing Then
					Me._customMethods = New CustomMethods(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

				' Runs after every helper exists, so custom initialisation can reach any of them
				' through this configuration.
				Me._customMethods.Initialise()

			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				' A screen data exception supplies its own error type and user message; any other
				' exception is reported as an InitialiseScreen error with the exception attached.
				SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				SetAbortAndClose(CloudStreetErrorType.InitialiseScreen, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				' Checked in Finally so the main form hears of a critical error whichever catch
				' set the abort flag.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing)
				End If
			End Try

		End Sub

		''' <summary>
		''' MainCancelButton is not in this list, so its permissions are left as they are.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.ClientIDSelector.ControlPermissions.ApplyPermissionType()
				.ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
				.ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
				.ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
				.ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ProductIDSelector.ControlPermissions.ApplyPermissionType()
				.ProductIDSelector_Label.ControlPermissions.ApplyPermissionType()
				.ProductIDSelector_Button.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()

			'Make sure the data in the static cache is invalidated
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			' Events are suppressed only while the cache is cleared, so dropping the cached item
			' does not fire change handlers.
			WFSV.IsSuppressEvents = False

			Refresh()

			' Pressing Enter triggers the save button and Esc triggers the cancel button.
			DirectCast(DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			DirectCast(DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

			Me.DataBinder.SetControlInitialValues()
			' Set after Refresh, so that first Refresh still runs the binder's clear-and-default
			' path.
			IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try
				'Refresh the data bindings with the latest data
				If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid) Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				'Set the state of all the controls
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

				'Set the state of all the controls
				_businessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				SetAbortAndClose(CloudStreetErrorType.InitialiseScreen, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			Me._businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Focuses the configured initial control if there is one, otherwise the first tab stop on
		''' the form.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If MyBase.InitialControl IsNot Nothing Then
				MyBase.InitialControl.Focus()
				MyBase.InitialControl.Select()
			Else
				Me.SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Screen is typed Object, so this call is late-bound; it moves to the next tab stop in
			' the chosen direction, looks inside nested containers and wraps past the end.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop; a plain text box that gets
			' focus then has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

#Region "Properties"

		''' <summary>
		''' Stays False until ShowScreen has finished its first Refresh.
		''' </summary>
		Public Property IsInitialised As Boolean = False

		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Read-only Properties"

		''' <summary>
		''' Returned as Object, so member calls on it are resolved at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return Me.DialogForm
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return Me._businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder() As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		Friend ReadOnly Property Fields As Fields
			Get
				Return Me._fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's name is exactly "CancelButton".
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

	End Class

	''' <summary>
	''' Holds two read-only flags that can be set only through the constructor.
	''' </summary>
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub
	End Structure

End Namespace
