Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants

Namespace Producer.Editor
  ''' <summary>
  ''' Screen configuration for the producer dialog, which adds, edits or deletes one producer.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' With IsCloseOnSave set, a successful save closes the dialog instead of refreshing it in
    ''' place.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

#Region " Private Members "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region "Public Members"
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' The property is declared without a type, so it returns the dialog form as Object.
    ''' </summary>
    Friend ReadOnly Property Screen()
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
    ''' <summary>
    ''' Shadows the base Fields with the editor's own Fields type, cast from the base _fields
    ''' created in Initialise.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property
#End Region

    ''' <summary>
    ''' Clears the abort flag and sizes the dialog at 580 by 360 before building its parts. Order
    ''' matters here: the Controller constructor reads Fields and BusinessLogic to attach handlers,
    ''' so both must exist first. Each part is made only once, so calling Initialise again keeps the
    ''' existing objects and handlers.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      MyBase.ClearAbortAndClose()
      DialogWidth = 580
      DialogHeight = 360
      ScreenName = "Producer.Editor"
      ScreenTitle = "Producer"
      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Applies the permission each control already carries. Cancel is not in this list; it gets its
    ''' permission from Main_RefreshControlPermissions.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ProducerNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProducerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' The cache is cleared with events suppressed, so no change handler reacts to the cleared
      ' data.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False at this point, so this Refresh always reloads the controls.
      Refresh()
      ' Enter in the dialog triggers Save and Escape triggers Cancel, through the form's accept
      ' and cancel buttons.
      DirectCast(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl
      DirectCast(DialogForm, System.Windows.Forms.Form).CancelButton = Fields.MainCancelButton.ButtonControl
      DataBinder.SetControlInitialValues()
      ' IsInitialised is set last, so later Refresh calls can skip reloading a clean screen whose
      ' cached data is valid.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' The controls are reloaded when the screen is not yet initialised, when the binder is
        ' dirty, or when the cached screen data fails IsValid. Only a clean, initialised screen
        ' with valid data keeps its current values.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If
        IsContentShowing = True
        ' Program rather than User marks this recompute as coming from code, not from an edit.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
        _businessLogic.RefreshState()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses the screen's chosen initial control when one is set; otherwise focus goes to the
    ''' first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Passing the form itself as the starting control makes SelectNextControl pick its first tab
      ' stop. If that stop is a NonMaskedTextBox, its selection is then reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

  End Class
End Namespace
