Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces.Screen
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Helpers

Namespace ClientReceipt_Adjustment.Editor
    ''' <summary>
    ''' Holds this screen's parts and settings. Each part is built only once and is handed this
    ''' instance, so a later Initialise call reuses the parts that already exist.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Sub New()
            MyBase.New()

            ' IsInitialised stays False until ShowScreen finishes, so the first Refresh fills in
            ' new-screen defaults. The screen closes after a save instead of resetting.
            Me.IsInitialised = False
            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False
        End Sub

        Public Overloads Property IsInitialised As Boolean
        Public Overloads Property SpawnParameters As SpawnParameters

#Region " Friend Properties "

        Friend Overloads Property CustomMethodResult As ICustomMethodResult
        Friend Overloads Property IsCloseOnSave As Boolean
        Friend Overloads Property IsResetOnSave As Boolean

        Friend Overloads ReadOnly Property Screen As Object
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

        Friend Overloads ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' The match is by control name, so renaming the cancel button's control changes
                ' this result.
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            Me.IsInitialised = False

            ' Clears any earlier abort so that a failure in a previous run does not close this
            ' one.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 313

            Me.ScreenName = "ClientReceipt_Adjustment.Editor"
            Me.ScreenTitle = "Account Adjustment"

            Try
                Try
                    ' Fields and BusinessLogic must exist before the Controller is built, because
                    ' its constructor attaches handlers through both of them.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    _customMethods.Initialise()

                Catch ex As ScreenDataException
                    ' ScreenDataException carries its own error type and user message. Any other
                    ' exception is reported as Generic.
                    Me.SetAbortAndClose(CType(ex.ErrorType, ErrorTypeEnum), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    Me.SetAbortAndClose(ErrorTypeEnum.Generic, Nothing, ex, Nothing, Nothing, Nothing)
                End Try

            Finally
                ' This runs in Finally, so the critical error is reported whichever path set the
                ' abort flag.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
                .ReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .ReceiptDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()

                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()
            'This function gets called once after change screen if the screen is CHANGE or OTHER but ENTRY screens
            '  call it a second time by calling call EntryScreen_ResetScreen(). ResetScreen() is called on a form
            '  that is already open and used for entry of other records.

            WFSV.IsSuppressEvents = True

            ' Events are suppressed only while the cached row is cleared, so no handler reacts to
            ' this change.
            SCREENDATA.CacheItem = Nothing

            WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' Enter triggers Save and Esc triggers Cancel on the dialog.
            CType(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            CType(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' This runs after Refresh, so the recorded initial values are the loaded or defaulted
            ' ones and not blanks.
            Me.DataBinder.SetControlInitialValues()

            ' This is set last, so the Refresh above still takes the not-initialised path that
            ' applies defaults and spawn parameters.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                'Set the selected values but only for textboxed on the screen.
                '  If this was called from show, just after change screens, it is safe to set the selected values. No events will be
                '  caused. If called in response to an event message, setting selected values will cause events messages to be sent, since changing values, which in this case is also setting selected values, triggers events.
                '  This can result in infinite loops.

                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                    ' Controls reload when the screen is not yet initialised, when IsDirty is set,
                    ' or when the screen data is not valid. An initialised, clean screen with
                    ' valid data keeps its current values.
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' Permissions always use the new-record interaction type, whether or not an
                ' existing receipt was loaded.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NewRecord)

                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(CType(ex.ErrorType, ErrorTypeEnum), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypeEnum.Generic, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#Region " Set Focus to Control "

        Public Overrides Sub SelectInitialControl()
            'This approach came from instrumeting the application with timer checks and it always found that the SelectNextControl
            '  would display the first control then display the InitialControl pushing focus back to the original control(batch number)
            '  after the screen was displayed. This new strategy avoids that. This code could be moved into the CONTROLLER.
            If Not Me.InitialControl Is Nothing Then
                ' Focus is given first and then Select, so the initial control ends with both
                ' focus and selection.
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' With wrap set, moving past the last tab stop returns to the first one, and the
            ' reverse when going backward.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the screen itself selects its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            'This restriction was added after an attempt to position the cursor in the date part of the time field.
            'Here we attempt to set the current position in the TimeTextBoxes.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class
End Namespace
