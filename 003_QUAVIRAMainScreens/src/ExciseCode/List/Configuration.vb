Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels

Namespace ExciseCode.List
  ''' <summary>
  ''' Screen configuration for the excise codes list, a read-only grid with no filters.
  ''' </summary>
  Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' False throughout Initialise and the first Refresh, so BusinessLogic always reloads then;
    ''' ShowScreen sets it True afterwards.
    ''' </summary>
    Public Property [IsInitialised] As Boolean = False
    Public Property [SpawnParameters] As SpawnParameters

    ''' <summary>
    ''' The content column tagged CONTENT_PANEL by View.CreateScreen, found by Id within the screen
    ''' panel.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property
    Friend ReadOnly Property [BusinessLogic] As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property
    Friend ReadOnly Property [DataBinder] As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property
    Friend ReadOnly Property [Fields] As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Clears any earlier abort, then creates each part once, reusing it on later calls. Fields
    ''' comes first because View.Initialise reads Fields.Tabs. A ScreenDataException passes its own
    ''' error type, message and texts to SetAbortAndClose; any other exception is recorded as the
    ''' generic Exception type. Either way the Finally raises ScreenCriticalError.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      Me.IsInitialised = False
      Me.ClearAbortAndClose()
      Me.ScreenName = "ExciseCode.List"
      Me.ScreenTitle = "Excise Codes"
      Try
        If (_fields Is Nothing) Then _fields = New Fields(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)
        ' The default tab is selected first, then View.Initialise selects "Grid" by name.
        Me.Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch cscNothingFoundException As ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        ' Runs on success too, but only reports when an abort was flagged in this call, since
        ' ClearAbortAndClose reset it at the start.
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Only the grid tab's permissions are applied here; the grid's own permissions are applied by
    ''' DataBinder after binding.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      Me.Fields.GridTab.ControlPermissions.ApplyPermissionType()
    End Sub

    ''' <summary>
    ''' Suppresses events while the cached data is dropped and the grid cleared, so the following
    ''' Refresh finds Grid_DATA invalid and reloads. IsInitialised turns True only after that
    ''' Refresh; Refresh resumes the drawing suspended here.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True
      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False
      Me.Refresh()
      Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Dispatches on the selected tab's name; "Grid" is the only case, so any other name loads
    ''' nothing. Errors are routed to SetAbortAndClose as in Initialise.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()
        MyBase.IsContentShowing = True
        Select Case Me.Fields.Tabs.SelectedTab
          Case Is = "Grid"
            Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End Select
        Me.SelectInitialControl()
        ' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
        If (RENNONOR.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()
        Me.Fields.Tabs.ResumeDrawing()
      Catch cscNothingFoundException As ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      Me.BusinessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Guards allow the call before Initialise has built Fields and its tab strip.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Prefers the base class's InitialControl, giving it focus and selection; otherwise the grid
    ''' is selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If (Not MyBase.InitialControl Is Nothing) Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        Me.Fields.Grid.Select()
      End If
    End Sub

  End Class
End Namespace
