' Builds and drives the client statement list screen. Initialise creates the field, data binder,
' business logic, controller and view objects, each bound to this configuration, then selects the
' default tab and initialises the view. ShowScreen clears the cached filter lookups and grid data,
' calls Refresh, and only then marks the screen initialised. Refresh reloads filters when needed,
' decides from filter validity whether content shows, reloads the grid on the Grid tab, and
' collapses or expands the filter panel. Failures in Initialise and Refresh go through
' SetAbortAndClose, and the Finally block then reports them with MainForm.ScreenCriticalError.
#Region "   Imports"

Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Main.Screens.ClientStatement
Imports QUAVIRA.Main.Screens.ClientStatement.List.UIFields
Imports CloudStreet.WinForms.Layout.Panels

#End Region

Namespace ClientStatement.List
	Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

#Region "   Members"

    ''' <summary>
    ''' These collaborators are created in Initialise only while still Nothing, so a repeated
    ''' Initialise reuses them and does not build a second Controller.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "   Properties"

    ''' <summary>
    ''' Stays False until the end of ShowScreen, so the first Refresh always reloads the main
    ''' filters.
    ''' </summary>
    Public Property [IsInitialised] As Boolean = False
    ''' <summary>
    ''' Defaults to True, so the first Refresh with valid filters shows content; Refresh reads it
    ''' only when content is hidden.
    ''' </summary>
    Public Property [IsFilterButtonClicked] As Boolean = True
    Public Property [SpawnParameters] As SpawnParameters

    ''' <summary>
    ''' Typed Object, so ActiveControl and SelectNextControl on it are late-bound calls on the
    ''' content panel.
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
    Friend ReadOnly Property [IsCancelButtonActive] As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

#Region "   Initialise"

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False

      ' Clears any abort from an earlier run, so the Finally block reacts only to failures from
      ' this call.
      Me.ClearAbortAndClose()

      Me.ScreenName = "ClientStatement.List"
      Me.ScreenTitle = "Client Statements"
      Try
        ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
        ' handlers, so both must exist before it.
        If (_fields Is Nothing) Then _fields = New Fields(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)

        Me.Fields.Tabs.SelectDefaultTab()

        _view.Initialise()
      Catch cscNothingFoundException As ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        ' Runs on success as well, but reports only when an abort was recorded.
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .AddClientStatementButton.ControlPermissions.ApplyPermissionType()
            .GenerateAllStatementsButton.ControlPermissions.ApplyPermissionType()
            .AddClientStatement_ProcessButton.ControlPermissions.ApplyPermissionType()
            .ExportClientStatementListButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            ' Filter Panel
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LastSaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterDirectDebitScheduleTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .HasPositiveStatementBalanceFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotSentFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()

      ' Cache and grid clearing happens with the suppress flag set, so handlers that check it
      ' ignore these changes.
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM = Nothing

      GRID_DATA.CacheItem = Nothing

      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      ' Runs while IsInitialised is still False, so RefreshMainFilters is always called on this
      ' path.
      Me.Refresh()

      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' Check for Screen Data Initialise
        If (Not ((Me.IsInitialised) AndAlso (Not Me.DataBinder.IsDirty))) OrElse (Not FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
          Me.DataBinder.RefreshMainFilters()
        End If

        ' Check Validation of the Filters
        If (Not Me.DataBinder.Filters_IsValid()) Then
          MyBase.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
        ElseIf (Not MyBase.IsContentShowing) Then
          MyBase.IsContentShowing = Me.IsFilterButtonClicked
        End If
        Me.SetContentPanelVisibility(IsContentShowing)

        ' Only the Grid tab has refresh work, and the grid reloads only while content shows.
        Select Case Me.Fields.Tabs.SelectedTab
          Case Is = "Grid"
            If MyBase.IsContentShowing Then Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End Select

        MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        Me.BusinessLogic.RefreshState()

        Me.SelectInitialControl()

        If (RENNONOR.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

        ' The filter panel collapses only when content shows and auto-collapse is on; every other
        ' case expands it.
        If (MyBase.IsContentShowing) AndAlso (WFSV.IsAutoCollapseFilterPanel) Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()
      Catch cscNothingFoundException As ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Needs Initialise to have created _view first.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      Me.BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' These null checks let tab navigation be called before Initialise has built the fields.
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' An InitialControl set on the base takes priority; without one, focus goes to the first
    ''' filter.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If (Not MyBase.InitialControl Is Nothing) Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        Me.SelectFirstFilter()
      End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Moves along tab stops, including nested controls, and wraps from the last control back to
      ' the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Searching forward from the collapse button puts focus on the first tab-stop control after
      ' it in the expanded filter panel.
      MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Me.Fields
        ' Display Filter Collapse Button - Allows Filter Panel to be Re-expandend & Filter to be Re-selected
        Dim pnl = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        ' Without a content panel in the dock, neither visibility nor the collapse button's
        ' permission changes.
        If (pnl Is Nothing) Then Exit Sub
        pnl.Visible = isVisible
        If (isVisible) Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
      End With
    End Sub
#End Region

	End Class

End Namespace
