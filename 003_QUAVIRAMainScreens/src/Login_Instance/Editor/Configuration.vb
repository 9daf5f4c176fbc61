' Assembles the Login screen and controls its lifecycle. Initialise builds fields, data binder,
' business logic, controller and view in that order, because the controller's constructor reads
' the fields and business logic. ShowScreen runs a first Refresh while IsInitialised is false, so
' controls are bound and PostInitialise_Action runs once. It then sets the form's accept and
' cancel buttons and marks the screen initialised. Later refreshes rebind controls only when the
' data binder is dirty and always recompute button permissions. Every stage records failures as an
' abort state, which is escalated to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.Helpers

Namespace Login_Instance.Editor

Public Class Configuration
    
    Inherits CloudStreet.WinForms.Base.Configuration
    
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters,  QUAVIRA.Main.Screens.Login_Instance.Editor.SpawnParameters)

        ' Clears both the initialised flag and any earlier abort, so reinitialising starts a fresh
        ' lifecycle.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        'Suggested dimensions for this screen
        '----------------------------------
        Me.DialogWidth = 370
        Me.DialogHeight = 313

        'Standard Properties
        '--------------------
        Me.ScreenName = "Login_Instance.Editor"
        Me.ScreenTitle = "Login"

        Try
            ' Each component is created only if missing, so calling Initialise again keeps the
            ' existing instances and their event wiring.
            If _fields Is Nothing Then _fields = New Login_Instance.Editor.Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New Login_Instance.Editor.DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New Login_Instance.Editor.BusinessLogic(Me)
            ' The controller must come after fields and business logic, because its constructor
            ' attaches their handlers.
            If _controller Is Nothing Then _controller = New Login_Instance.Editor.Controller(Me)
            If _view Is Nothing Then _view = New Login_Instance.Editor.View(Me)

        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Pushes each listed control's configured permission state onto the control itself.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .PasswordNameTextBox.ControlPermissions.ApplyPermissionType()
            .PasswordNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .VersionTextBox.ControlPermissions.ApplyPermissionType()
            .VersionTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AppInstanceComboBox.ControlPermissions.ApplyPermissionType()
            .AppInstanceComboBox_Label.ControlPermissions.ApplyPermissionType()
            
            .Main_PasswordResetButton.ControlPermissions.ApplyPermissionType()
            
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            
        End With

    End Sub

    Public Overrides Sub ShowScreen()

        WFSV.IsSuppressEvents = True
        
        WFSV.IsSuppressEvents = False

        ' Runs before the accept/cancel wiring and before IsInitialised is set. This first refresh
        ' therefore binds all controls and runs PostInitialise_Action.
        Me.Refresh()

        ' Mapping the form's AcceptButton and CancelButton makes Enter and Esc press the Save and
        ' Cancel buttons.
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

        Me.Fields.MainSaveButton.Caption = "OK"

        Me.DataBinder.SetControlInitialValues()

        ' From here on, Refresh skips PostInitialise_Action and rebinds controls only while the
        ' data binder is dirty.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
                
        Try
            ' Controls are rebound on first refresh or when there are unsaved changes; otherwise
            ' their current values are kept.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True

            If Not Me.IsInitialised Then
                _businessLogic.PostInitialise_Action()
            End If
                
            ' Button permissions are recomputed on every refresh, whichever branch ran above.
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            
        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen

    End Function
                                             
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        _businessLogic.KeyDown(key)
        
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' InitialControl is set by PostInitialise_Action. It is Focused and then Selected; the
        ' first tab-stop control is the fallback.
        If InitialControl IsNot Nothing Then 
            InitialControl.Focus()
            InitialControl.Select()
            Exit Sub        
        End If

        SelectFirstControl()
        
    End Sub
    
    Friend Sub SelectNextControl (currentControl As Windows.Forms.Control, isForward As Boolean)

        ' Screen is typed Object, so this is a late-bound call on the dialog form. The flags
        ' restrict it to tab stops, include nested controls and wrap at either end.
        Screen.SelectNextControl( currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl ()

        ' Starting from the form itself selects its first tab-stop control. Resetting a text box's
        ' selection then keeps its existing text from being left selected.
        Screen.SelectNextControl( Screen, True, True, True, True )

        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            
        End If

    End Sub
    
    Private _view as QUAVIRA.Main.Screens.Login_Instance.Editor.View
    Private _dataBinder as QUAVIRA.Main.Screens.Login_Instance.Editor.DataBinder
    Private _businessLogic as QUAVIRA.Main.Screens.Login_Instance.Editor.BusinessLogic
    Private _controller as QUAVIRA.Main.Screens.Login_Instance.Editor.Controller
    
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As QUAVIRA.Main.Screens.Login_Instance.Editor.SpawnParameters

    ''' <summary>
    ''' With these defaults, a save closes the dialog with OK and does not reset.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Returned as Object, so members such as ActiveControl and SelectNextControl are resolved late
    ''' at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm
            
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As QUAVIRA.Main.Screens.Login_Instance.Editor.BusinessLogic
        Get
            Return _businessLogic

        End Get
    End Property

    Friend ReadOnly Property DataBinder As QUAVIRA.Main.Screens.Login_Instance.Editor.DataBinder
        Get
            Return _dataBinder

        End Get
    End Property
    
    Friend ReadOnly Property Fields () As QUAVIRA.Main.Screens.Login_Instance.Editor.Fields
        Get
            Return DirectCast(Me._fields, QUAVIRA.Main.Screens.Login_Instance.Editor.Fields)

        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive () As Boolean
        Get
            ' Compares the active control's Name, so it is true only for a control named exactly
            ' "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"

        End Get
    End Property
    
End Class

End Namespace
