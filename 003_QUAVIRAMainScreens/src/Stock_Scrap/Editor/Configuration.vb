' Holds the stock scrap editor's settings and owns its collaborators (Fields, DataBinder,
' BusinessLogic, Controller and View), which Initialise creates and accessor properties expose.
' Initialise must run before ShowScreen, since ShowScreen uses the objects it creates. ShowScreen
' clears cached data with events suppressed, refreshes, binds Enter/Esc to save/cancel and
' captures the initial control values before marking the screen initialised. Refresh reloads
' controls only when needed, then recomputes permissions and state and selects a starting control.
' Controller wires the button clicks and text changes to BusinessLogic, and State records whether
' the screen is adding or editing.
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security


Namespace Stock_Scrap.Editor

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Defaults: close the dialog after a successful save, and do not reset it.
    ''' </summary>
    Public Sub New()
      'PLACE CONFIG VALUES HERE
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

#Region " Object Accessors "

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and SelectNextControl are resolved
    ''' late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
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
    ''' Shadows the base Fields to expose this screen's concrete Fields type; DirectCast throws if
    ''' _fields holds another type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

#End Region


#Region " Misc "

    ''' <summary>
    ''' Compares the focused control's name to the literal "CancelButton"; throws if no control is
    ''' active.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region '/Misc

    ''' <summary>
    ''' Resets state and sizes the dialog, then creates each collaborator only if missing, so repeat
    ''' calls reuse them. Order matters: Controller's constructor reads Fields and BusinessLogic, so
    ''' both must exist first.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
      IsInitialised = False
      ClearAbortAndClose()

      'THESE CONFIGURATION VALUES SHOULD BE BY SCREEN
      DialogWidth = 620
      DialogHeight = 458
      ScreenName = "Stock_Scrap.Editor"
      ScreenTitle = "Scrap Stock"

      Try

        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch ex As ScreenDataException
        SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Applies the starting permission for each field and its label, then for the save button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
        .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()

        'Insert Initial Button/Container Permissions
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      'SET SCREEN FIELDS TO INITIAL VALUES
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      ' Events are suppressed while the cache is cleared, so the TextChanged handlers don't mark
      ' the screen dirty.
      SCREENDATA.CacheItem = Nothing
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      ' IsInitialised is still False here, so this Refresh always reloads the controls.
      Refresh()

      'BIND BUTTONS
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      ' With both bound, Enter clicks save and Esc clicks cancel.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      'CAPTURE FIELD CONTROL VALUES FOR SCREEN STATE CHANGE COMPARISON
      DataBinder.SetControlInitialValues()
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Reloads unless the screen is initialised, clean and valid. Example: initialised True,
        ' dirty False, data valid gives a skip; any one of the three failing gives a reload.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
        IsContentShowing = True

        ' Permissions are computed before RefreshState, which then resets and reapplies the save
        ' button's permissions.
        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
        _businessLogic.RefreshState()
        SelectInitialControl()

        'Refreshes counts upon MDI when child screens are killed.
        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
        SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      'Select a specific control, or default to SelectFirstControl
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    'Screens with LayoutControls/panels need their own SelectNextControl & SelectFirstControl.
    '  This selects the first control in the tool bar (because the fields are hidden) and the
    '  controls don't trickle in from alt-tabbing. Alt-tab resulted in the first hidden control 
    '  in the last column getting the focus instead of the small cancel button.
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
      ' Arguments: tab stops only, nested controls included, wrap around at the ends.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab-stop control; if that is a text box,
      ' its selection is reset.
      Screen.SelectNextControl(Screen, True, True, True, True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub


  End Class

  ''' <summary>
  ''' Add and Edit are set together by BusinessLogic.GetState.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub
  End Structure

  Public Class Controller

    ''' <summary>
    ''' Needs Fields and BusinessLogic to exist already, which Initialise ensures before
    ''' constructing this.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
      End With

    End Sub

  End Class

End Namespace
