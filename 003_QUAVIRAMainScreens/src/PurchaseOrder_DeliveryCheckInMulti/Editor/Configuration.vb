Option Explicit On
Option Infer Off


Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property IsInitialised As Boolean = False ' The InitialState flag shows if ShowScreen was called
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False


#Region " Properties "


    ''' <summary>
    ''' The return type is Object, so calls such as ActiveControl and SelectNextControl are resolved
    ''' at run time on the dialog form.
    ''' </summary>
    Friend Shadows ReadOnly Property Screen() As Object
        Get
            Return MyBase.DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' The cast holds because Initialise always stores a Fields instance in _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Matches the active control by its Name only.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


#End Region

#Region " Abstract Methods "

    ''' <summary>
    ''' Re-initialising reuses the collaborators already built and only resets the flags and the
    ''' abort state.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()

        'The following values should be defaulted - they will be set in the Screen Table but provide values here if not defined in the database
        DialogWidth = 570
        DialogHeight = 371
        ScreenName = "PurchaseOrder_DeliveryCheckInMulti.Editor"
        ScreenTitle = "Confirm Multiple Deliveries"

        Try
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' Controller must come after Fields and BusinessLogic, because its constructor hooks
            ' the button clicks to them.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' This runs only once every collaborator exists, so custom methods can reach any of
            ' them.
            _customMethods.Initialise()

            'Note:  No call to specific screen methods should be performed in this class (and certainly not within either of the Initialise or Refresh overrides)

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            ' The first argument is left out, so the default error type is used.
            SetAbortAndClose(, exception:=ex)
        Finally
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub


    Public Overrides Sub ApplyInitialPermissions()
        'This subroutine applies initial permissions (Enabled, Disabled, Read Only or Hidden) for controls on the screen
        '   These values may subsequently be overridden depending on data values or form state

        With Fields

            .PurchaseOrderNoTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .PurchaseOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled
            .DeliveryFromDateTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .DeliveryFromDateTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled
            .DeliveryToDateTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .DeliveryToDateTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled
            .OrderCountTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .OrderCountTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled
            .LocationNameTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled
            .SupplierTextBox.ControlPermissions.ApplyPermissionType() 'Enabled
            .SupplierTextBox_Label.ControlPermissions.ApplyPermissionType() 'Enabled

            .MainSaveButton.ControlPermissions.ApplyPermissionType() 'Enabled

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cache is cleared so that no handler reacts to it. They
        ' are turned back on before Refresh, which must raise them.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh loads the controls and runs
        ' PostInitialise.
        Refresh()

        ' Enter triggers Save and Esc triggers Cancel.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        'The following statement sets the default caption for the Main Save Button - can be overridden following the screen load
        Fields.MainSaveButton.Caption = "Confirm"

        'The following subroutine is called to set the initial values for all screen controls
        DataBinder.SetControlInitialValues()

        'The following code specifies that the Screen Intialisation has been completed
        IsInitialised = True
    End Sub

    ''' <summary>
    ''' Controls are reloaded unless the screen is initialised, the binder is clean and the data is
    ''' valid. For example, a refresh after a successful reset-on-save reloads them because
    ''' IsInitialised was cleared.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try
            'This subroutine populates the Entity data to be displayed on the screen
            If (Not (IsInitialised AndAlso (Not _dataBinder.IsDirty))) OrElse (Not SCREENDATA.IsValid) Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            If Not IsInitialised Then
                ' PostInitialise runs only before initialisation ends. Any message it returns is
                ' treated as fatal and the screen aborts.
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    Throw New ScreenDataException(CustomMethodResult)
                End If
            End If
            ' Permissions are worked out before the state refresh, which resets and applies the
            ' save button permission last.
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.System)
            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(, exception:=ex)
        Finally
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Creates a new instance of the layout panel with controls location (view)
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function

    ''' <summary>
    ''' All key strokes (unless tagged as Suppress Keydown Events) pass through the KeyDown method in business logic,
    ''' allowing custom processing to be executed.
    ''' </summary>
    ''' <param name="key">Key Event Arguments passed to this method</param>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' Both Focus and Select are called so the control is active as well as focused.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub


#End Region

#Region " Selection Handling "

    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
        ' With wrap set, moving past the last tab stop goes back to the first one, and moving
        ' before the first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself, this selects the first tab stop on the screen.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If (TypeOf (Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

    End Sub

#End Region

End Class
End Namespace
