' Holds the dispatch dialog's settings and owns its helper objects, which each receive this
' instance and reach one another through it. Initialise sizes and names the dialog and creates the
' fields, custom methods, data binder, business logic, controller and view. ShowScreen then
' refreshes, wires Enter and Escape to the save and cancel buttons and marks the screen
' initialised. Refresh reloads controls when needed, reapplies permissions and state and sets
' focus. Errors in Initialise and Refresh become an abort-and-close reported as a critical screen
' error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports System.Windows.Forms
Namespace SalesOrder_Dispatch.Editor
	Partial Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration
		Public Sub New()
			MyBase.new()
		End Sub
		'*** Common Screen Fields ***
		
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' False until ShowScreen completes; while it is False, Refresh always reloads the
        ''' controls, and the save handler clears it to force a reload.
        ''' </summary>
        Property IsInitialised As Boolean = False
		Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As ICustomMethodResult
		''' <summary>
		''' Default save behaviour: close the dialog with OK rather than reloading or resetting it.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
        ''' <summary>
        ''' Typed Object, so calls such as ActiveControl and SelectNextControl on it are resolved at
        ''' run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
			Get
                Return Me.DialogForm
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

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 570
            DialogHeight = 255
            ScreenName = "SalesOrder_Dispatch.Editor"
            ScreenTitle = "Confirm Order Dispatch"
            Try
                ' Helpers are created only when missing, so a repeat Initialise reuses them.
                ' Fields and BusinessLogic must exist before the Controller, whose constructor
                ' attaches the button handlers through them.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                
                End If
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                _customMethods.Initialise()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\Configuration.vb", "Initialise")
            End Try
        End Sub
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SalesOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
				.SalesOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With
        End Sub
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' AcceptButton and CancelButton make Enter and Escape press the save and cancel
            ' buttons on the WinForms form.
            DirectCast(DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            DirectCast(DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl
            Me.Fields.MainSaveButton.Caption = "Confirm"
            ' Runs after the first Refresh, which reloaded the controls unconditionally because
            ' IsInitialised was still False.
            Me.DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try
                ' Controls are kept only when the screen is initialised, not dirty and SCREENDATA
                ' is valid. For example, after a save clears IsInitialised the reload always
                ' happens, while an unedited, initialised screen with valid data keeps its
                ' controls.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Permissions are set before RefreshState, which reapplies the save button
                ' permission chosen here.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NewRecord)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\Configuration.vb", "Refresh")
            End Try
        End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		''' <summary>
		''' Focuses InitialControl when one is set, otherwise the first tab stop.
		''' </summary>
		Public Overrides  Sub SelectInitialControl()
			If InitialControl Is Nothing Then
				SelectFirstControl()
			Else
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub
		Friend  Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Moves among tab stops only, descending into containers and wrapping at the ends, so
			' F7 and F8 cycle through the whole dialog.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
		Friend  Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; if that is a
            ' NonMaskedTextBox, its selection is reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

    End Class
	''' <summary>
	''' Add and Edit flags derived from SalesOrderID by BusinessLogic.GetState.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean

		Public ReadOnly Property Edit As Boolean
		Public Sub New( _
					 ByVal Add As Boolean _
					, ByVal Edit As Boolean _
				)
			Me.Add = Add
			Me.Edit = Edit
		End Sub
	End Structure
End Namespace
