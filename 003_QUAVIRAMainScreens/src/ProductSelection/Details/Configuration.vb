Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures

Namespace ProductSelection.Details
''' <summary>
''' Screen configuration for a product selection: the selection product on the Main tab with the
''' grid of products it holds. It owns the fields, data binder, business logic, controller and view.
''' </summary>
Public Class Configuration
Inherits CloudStreet.WinForms.Base.Configuration

#Region "Declaration"
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region

#Region "Properties"
  ''' <summary>
  ''' Each Initialise resets this to False, and only the end of ShowScreen sets it True. While it is
  ''' False, Refresh reloads the controls whatever the dirty flag or cache state.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters

  ''' <summary>
  ''' No type is declared, so this is Object, and the ActiveControl and SelectNextControl calls made
  ''' through it are late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
      ' _fields is held by the base class, and returning it as Fields converts it at run time.
      Return _fields
    End Get
  End Property
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' If the content panel has no active control, reading Name on Nothing throws.
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
#End Region

#Region "Methods"
  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    ' The cast comes before the Try, so a spawn parameter of another type throws out of Initialise
    ' instead of going through SetAbortAndClose.
    Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    ScreenName = "ProductSelection.Details"
    ScreenTitle = "Product Selection Details"

    Try
      ' Parts are created only when missing. Controller reads Fields and BusinessLogic in its
      ' constructor, so both must exist before it.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      ' The default tab is chosen here because Refresh reloads the grid and permissions only when
      ' the selected tab is "Main".
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
        .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ShortTastingNoteTextBox.ControlPermissions.ApplyPermissionType()
        .ShortTastingNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LongTastingNoteTextBox.ControlPermissions.ApplyPermissionType()
        .LongTastingNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ItemCostPriceTextBox.ControlPermissions.ApplyPermissionType()
        .ItemCostPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
        .DeleteButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()

    WFSV.IsSuppressEvents = True
    ' While SCREENDATA.CacheItem is Nothing, SCREENDATA.IsValid returns False, so every Refresh
    ' reloads the controls.
    SCREENDATA.CacheItem = Nothing
    Grid_DATA.CacheItem = Nothing
    Grid_DATA.ProductID_CACHEITEM = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False

    ' This first Refresh runs with IsInitialised False, so the controls are always reloaded.
    Refresh()

    ' Once IsInitialised is True, later refreshes reload controls only when the binder is dirty or
    ' SCREENDATA.IsValid fails.
    DataBinder.SetControlInitialValues()
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()

      ' Controls are reloaded on the first refresh, while dirty, or when the record's cache is stale.
      If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
        ' OrElse short-circuits, so IsValid is called only when the screen is initialised and not
        ' dirty. In that case IsValid can also clear an expired CacheItem.
        _dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      Select Case Fields.Tabs.SelectedTab
        Case "Main"
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
          ' Permissions are recomputed with no user interaction on each refresh of the Main tab,
          ' whether or not the grid was reloaded.
          _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
      End Select

      ' This runs after the tab work, for any selected tab.
      _businessLogic.RefreshState()

      SelectInitialControl()

      If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Fields.Tabs.ResumeDrawing()
    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then
        ' On abort, the dirty flag is cleared and the Cancel permission state is applied before
        ' the screen is reported as a critical error.
        Me.DataBinder.IsDirty = False
        Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Cancel)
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

  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      ' With no InitialControl, focus goes to the first tab stop in the content panel.
      Me.SelectFirstControl()
    End If
  End Sub

  Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the panel itself, going forward with wrap selects its first tab-stop control,
    ' nested ones included.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
#End Region

End Class
End Namespace
