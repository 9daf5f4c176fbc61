' Sets up and drives the Generate Sales Order dialog. Initialise builds the fields, custom
' methods, data binder, business logic, controller and view, and hands each of them this object so
' they can reach one another through its properties. ShowScreen clears the cached lookup data,
' runs Refresh to load the controls, wires the dialog's accept and cancel buttons, and only then
' marks the screen initialised, so the first load takes the defaulting path in DataBinder.
' Initialise and Refresh pass any ScreenDataException or other exception to SetAbortAndClose, and
' they report a critical error when the abort flag ends up set.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Main.Screens.SalesOrder_Generate.Editor
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports QUAVIRA.Common.Structures.Dataports
Imports QUAVIRA.Common.DAL.Types
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos.Schema

Namespace SalesOrder_Generate.Editor
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Stays False through the first Refresh that ShowScreen triggers, so DataBinder clears the
    ''' fields and fills defaults from the spawn parameters and the current user.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the last custom method result; DataBinder shows its UserMessage when HasMessage is
    ''' set.
    ''' </summary>
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    Public Overloads Overrides Sub Initialise(spawnParams As ISpawnParameters)
      Me.SpawnParameters = spawnParams
      IsInitialised = False
      ' Clears any abort left from an earlier run, so the Finally check below reflects only this
      ' call.
      ClearAbortAndClose()

      DialogWidth = 520
      DialogHeight = 313

      ScreenName = "SalesOrder_Generate.Editor"
      ScreenTitle = "Generate Sales Order"

      Try
        ' Each collaborator is created only once, so calling Initialise again reuses the existing
        ' instances; Fields is created before the others.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        ' Runs only once all six collaborators exist.
        _customMethods.Initialise()
      Catch se As ScreenDataException
        SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.Unhandled, Nothing, ex)
      Finally
        ' The Finally runs on success too, but the report fires only when one of the catches has
        ' set the abort flag.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ClientIDSelector.ControlPermissions.ApplyPermissionType()
        .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .SaleByUIDComboBox.ControlPermissions.ApplyPermissionType()
        .SaleByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .DispatchLocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .DispatchLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .SaleLocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .SaleLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Clears the cached data and the three lookup lists while WFSV events are suppressed, so the
      ' Refresh below loads them afresh.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.SaleByUIDComboBox_CACHEITEM = Nothing
      SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = Nothing
      SCREENDATA.SaleLocationIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()

      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
      Fields.MainSaveButton.Caption = "Generate"

      ' Runs after Refresh has filled the controls.
      _dataBinder.SetControlInitialValues()

      ' Set last, so everything above, including the Refresh, runs as a first load.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Same as: not yet initialised, or IsDirty, or SCREENDATA not valid. Example: when the
        ' screen is initialised, IsDirty is False and SCREENDATA.IsValid is True, the reload is
        ' skipped and only permissions, state and focus are applied again.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If
        IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Edit)
        _businessLogic.RefreshState()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch se As ScreenDataException
        SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.Unhandled, Nothing, ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
    ''' <summary>
    ''' Focuses InitialControl when it is set; otherwise focuses the dialog's first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
      ' Starting from the form itself with wrap on lands on the first tab-stop control, nested
      ' controls included; if that control is a NonMaskedTextBox, its selection is then reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub

    ''' <summary>
    ''' Returns the dialog form typed as Object, so members used on it bind at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return DialogForm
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

    Friend ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Matches by control name, so it is True only when the focused control is named exactly
        ' CancelButton.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property
  End Class
End Namespace
