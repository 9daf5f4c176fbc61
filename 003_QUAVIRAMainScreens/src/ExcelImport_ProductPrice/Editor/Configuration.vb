' Sets up the product price import dialog on top of the base Configuration. Initialise creates the
' fields, custom methods, data binder, business logic, controller and view once each, and they
' reach one another through the properties here. ShowScreen runs Refresh, wires Enter and Escape
' to the two buttons, renames them and marks the screen initialised. Refresh rebinds controls,
' recomputes permissions and resets focus. Failures in Initialise and Refresh go through
' SetAbortAndClose to ScreenCriticalError.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Utils
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Layout.Panels

Namespace ExcelImport_ProductPrice.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Stays False until ShowScreen finishes. A reset after save sets it False again, so the next
    ''' Refresh clears the progress box and re-enables the buttons.
    ''' </summary>
    Public Property IsInitialised As Boolean = False


#Region " SpawnParameters "
    Public Property SpawnParameters As SpawnParameters
#End Region


    'prevent auto creation and disposing
    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' True by default, so a successful import closes the dialog with OK.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False


#Region " Expose internal objects "

    ''' <summary>
    ''' Returns DialogForm typed as Object, so calls such as ActiveControl and SelectNextControl on
    ''' it are late-bound.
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


    ''' <summary>
    ''' Shadows the inherited member so callers get this screen's Fields type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares against the Name that Fields gives the cancel button.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region


#Region " Override inherited functionality "

    ''' <summary>
    ''' Each object is created only if it is Nothing, so calling this again reuses existing
    ''' instances. The order matters because the Controller constructor reads Fields and
    ''' BusinessLogic to attach its handlers.
    ''' </summary>
    Public Overrides Sub Initialise(parameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = parameters
        IsInitialised = False

        ClearAbortAndClose() 'in case it has been set

        'Cache the dialog form size
        DialogWidth = 320
        DialogHeight = 226
        ScreenName = "ExcelImport_ProductPrice.Editor"
        ScreenTitle = "Import Product Prices"

        Try
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CacheItemExceptionType.UnhandledException, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permissions to the progress box, its label and the save button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields

            .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
            .ImportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        'this is called once when we create the DialogForm

        WFSV.IsSuppressEvents = True

        WFSV.IsSuppressEvents = False

        'be careful with field property change events executing twice due to API controls and losing ("changing") the "row dirty flag"
        'use _dataBinder.IsDirty flag if necessary

        Refresh()


        'set dialogform properties
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Enter now presses the save button, which starts the import, and Escape presses the close
        ' button.
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        'screen specific custom caption for main save button
        Fields.MainSaveButton.Caption = "Select File"
        ' These captions replace the "&Save" and "&Close" set in Fields, but KeyDown still handles
        ' Alt+S and Alt+C.
        Fields.MainCancelButton.Caption = "Close"

        DataBinder.SetControlInitialValues()

        ' Set last, so the Refresh above ran with IsInitialised False, cleared the progress box
        ' and ran PostInitialise_Action.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Rebinding happens on the first refresh or after a reset, or whenever the binder
            ' reports unsaved changes.
            If (IsInitialised = False) OrElse (_dataBinder.IsDirty = True) Then _dataBinder.RefreshControls()

            IsContentShowing = True 'hides the progress panel

            'Part of the postInit processing to refresh the screen
            If (IsInitialised = False) Then
                _businessLogic.PostInitialise_Action()
            End If

            ' Permissions are recomputed on every refresh, not only the first one.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ButtonClick)


            'set focus
            SelectInitialControl()


            'Call the manual refreshing of menu items to update the menu
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CacheItemExceptionType.UnhandledException, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overloads Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Initial Control"
    ''' <summary>
    ''' Focuses InitialControl when one is set, otherwise the first tab-stop control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl Is Nothing Then
            SelectFirstControl()
        Else
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Because wrap is True, moving forward from the last tab stop goes back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting the search from the form itself lands on its first tab-stop control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)


        ' Specific screen control - reset selection.
        If (TypeOf Screen.ActiveControl Is NonMaskedTextBox) Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub
#End Region


End Class
End Namespace
