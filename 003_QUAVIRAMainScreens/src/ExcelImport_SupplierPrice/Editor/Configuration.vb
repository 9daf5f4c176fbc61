' Builds and runs the Import Supplier Prices dialog. Initialise creates the screen's helpers
' (fields, custom methods, data binder, business logic, controller, view), each built only if it
' is still Nothing and each given this configuration. It then runs the custom-method setup.
' ShowScreen calls Refresh before it sets IsInitialised, so the first Refresh does the one-time
' steps: it resets the controls and runs PostInitialise_Action. Both Initialise and Refresh send
' any failure through SetAbortAndClose, and their Finally blocks report a critical screen error to
' the main form once the abort flag is set.
Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice.Editor

Namespace ExcelImport_SupplierPrice.Editor
Public Class Configuration
Inherits CloudStreet.WinForms.Base.Configuration

#Region "Declarations - Sub Classes & Objects"
    ''' <summary>
    ''' Calling Initialise again keeps these helpers, because each is created only while it is still
    ''' Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region "Declarations - Public Properties"
#Region "Instance Properties"
    ''' <summary>
    ''' Stays False until ShowScreen reaches its last step. Refresh and DataBinder.RefreshControls
    ''' use it to run their first-show work exactly once.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Shadows Property SpawnParameters As SpawnParameters
#End Region
#Region "Internal Properties"
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
#End Region
#End Region

#Region "Public Override Procedures"
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        ' This cast sits outside the Try, so an argument of any other ISpawnParameters type throws
        ' here instead of going through SetAbortAndClose.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Resetting to False makes the next ShowScreen repeat the first-refresh steps.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 320
        DialogHeight = 226

        ScreenName = "ExcelImport_SupplierPrice.Editor"
        ScreenTitle = "Import Supplier Prices"

        Try
            ' Order matters: the Controller constructor reaches Fields and BusinessLogic through
            ' this configuration to attach click handlers, so both must exist before it is built.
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
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If
            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Runs only after every helper exists, so custom methods can reach any of them.
            _customMethods.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message,
            ' while any other exception is passed along as the exception object.
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' Either catch path ends here, and the method name is passed so the report shows where
            ' the screen failed.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ExcelImport_SupplierPrice\ExcelImport_SupplierPrice.Editor\Configuration.vb", "Initialise")
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
            .ImportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


    Public Overrides Sub ShowScreen()
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Called while IsInitialised is still False, so this first refresh reloads the controls
        ' and runs PostInitialise_Action.
        Refresh()

        ' Enter fires the save button and Escape fires the cancel button through the standard
        ' WinForms dialog properties.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' Replaces the "&Save" and "&Close" captions set in Fields.
        Fields.MainSaveButton.Caption = "Select File"
        Fields.MainCancelButton.Caption = "Close"

        DataBinder.SetControlInitialValues()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded on the first refresh, or later only when the binder has been
            ' marked dirty.
            If Not IsInitialised OrElse _dataBinder.IsDirty Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            If Not IsInitialised Then
                _businessLogic.PostInitialise_Action()
            End If

            ' Permissions are worked out again on every refresh, not just the first.
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Init_Action, Nothing)
            SelectInitialControl()

            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ExcelImport_SupplierPrice\ExcelImport_SupplierPrice.Editor\Configuration.vb", "Refresh")
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Falls back to the first tab stop when no initial control has been set.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
#End Region

#Region "Internal Methods"
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' With wrap on, moving forward from the last tab stop goes back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself picks its first tab stop. If that control is a
        ' NonMaskedTextBox, its text selection is then reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub
#End Region

#Region "Objects"
    ''' <summary>
    ''' Typed as Object, so every call made through it is late-bound and resolved at run time.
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
            ' The base class stores _fields under a more general type, and this cast gives back
            ' the screen's own Fields.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares against "CancelButton", the Name that Fields gives MainCancelButton.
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
End Namespace
