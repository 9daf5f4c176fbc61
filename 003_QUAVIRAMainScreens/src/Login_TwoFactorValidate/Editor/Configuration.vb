Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.Helpers

Namespace Login_TwoFactorValidate.Editor

''' <summary>
''' The entry of the second factor's access code. MainForm reads the code and the trust-device choice once the dialog closes.
''' </summary>
Public Class Configuration

    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Initialise must run before ShowScreen; it builds the five collaborators that the rest of the
    ''' screen reaches through Configuration. The CType cast sits outside the Try. A spawn parameter
    ''' object of another ISpawnParameters type therefore throws InvalidCastException to the caller,
    ''' and the screen's abort path never sees it.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.SpawnParameters)

        ' Resetting the flag lets the first Refresh call go through DataBinder.RefreshControls,
        ' which fills the captions and clears the inputs.
        Me.IsInitialised = False
        ' Any abort state left from an earlier run is cleared, so the Finally check below reacts
        ' only to a failure in this call.
        Me.ClearAbortAndClose()

        'Suggested dimensions for this screen
        '----------------------------------
        Me.DialogWidth = 420
        Me.DialogHeight = 300

        'Standard Properties
        '--------------------
        Me.ScreenName = "Login_TwoFactorValidate.Editor"
        Me.ScreenTitle = "Two Factor Authentication"

        ' The order matters. Controller's constructor hooks handlers onto controls from Fields and
        ' onto methods of BusinessLogic, so both must exist before it runs. The Is Nothing guards
        ' mean a repeated Initialise keeps the existing objects and does not wire the handlers a
        ' second time.
        Try
            If _fields Is Nothing Then _fields = New Login_TwoFactorValidate.Editor.Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New Login_TwoFactorValidate.Editor.DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New Login_TwoFactorValidate.Editor.BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Login_TwoFactorValidate.Editor.Controller(Me)
            If _view Is Nothing Then _view = New Login_TwoFactorValidate.Editor.View(Me)

        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes its own error type, message, parameter text and user
            ' message through to the abort.
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            ' Any other exception is recorded as a SystemError, with the exception object kept for
            ' reporting.
            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' This runs on success and failure alike, but MainForm is only told when one of the
            ' catches set the abort flag.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Only these five controls have their permission type applied. The cancel button, the message
    ''' label and the header labels are not touched here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .AccessCodeTextBox.ControlPermissions.ApplyPermissionType()
            .AccessCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsTrustDeviceCheckBox.ControlPermissions.ApplyPermissionType()
            .IsTrustDeviceCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    ''' <summary>
    ''' The Enter key now triggers OK and Escape triggers Cancel, because these become the form's
    ''' AcceptButton and CancelButton. DirectCast throws if DialogForm is not a Windows Forms Form.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' Refresh loads the controls while IsInitialised is still False.
        Me.Refresh()

        DirectCast(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        ' From here on, Refresh skips RefreshControls, so a later refresh keeps the code the user
        ' typed and the trust choice.
        Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Refresh runs the load-once step, the permission refresh and the focus step, with the same
    ''' abort handling as Initialise.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try
            ' RefreshControls empties AccessCodeTextBox and unchecks the trust box. Running it
            ' after initialisation would wipe the user's input.
            If Not Me.IsInitialised Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

            ' RefreshControls sets InitialControl to AccessCodeTextBox, so on the first refresh
            ' focus lands in the code box.
            Me.SelectInitialControl()

        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Each call asks View for a new layout built from the current Fields controls.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' A set InitialControl wins. Otherwise focus goes to the first selectable control on the
    ''' dialog form.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
            Exit Sub
        End If

        SelectFirstControl()

    End Sub

    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

        ' Screen is typed Object, so this SelectNextControl call is resolved at run time against
        ' whatever DialogForm holds.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the container itself, moving forward with wrap, selects its first tab-stop
        ' control.
        Screen.SelectNextControl(Screen, True, True, True, True)

    End Sub

    Private _view As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.View
    Private _dataBinder As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.DataBinder
    Private _businessLogic As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.BusinessLogic
    Private _controller As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.Controller

    ''' <summary>
    ''' False until ShowScreen finishes; it decides whether Refresh reloads the controls.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.SpawnParameters

    ''' <summary>
    ''' This exposes DialogForm untyped, for the run-time control navigation above.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm

        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.BusinessLogic
        Get
            Return _businessLogic

        End Get
    End Property

    Friend ReadOnly Property DataBinder As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.DataBinder
        Get
            Return _dataBinder

        End Get
    End Property

    Friend ReadOnly Property Fields() As QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.Fields
        Get
            ' The DirectCast throws if _fields holds any object other than this screen's Fields.
            Return DirectCast(Me._fields, QUAVIRA.Main.Screens.Login_TwoFactorValidate.Editor.Fields)

        End Get
    End Property

End Class

End Namespace
