' Drives the pending sales order line list screen. Initialise builds the screen's helper objects,
' and ShowScreen clears cached filter data and the grid. Refresh reloads the filters, decides
' whether the content panel shows and refreshes the grid. Fields, DataBinder, BusinessLogic,
' Controller and View each receive this object and reach each other through its Friend properties.
' The expected order is Initialise, then ShowScreen, then Refresh for later updates, and
' IsInitialised stays False until the first ShowScreen finishes its Refresh. Failures in
' Initialise and Refresh are caught, recorded with SetAbortAndClose and reported to the main form
' as a critical screen error.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms

Namespace SalesOrderLine_Pending.List
Partial Public Class Configuration
Inherits Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Set to False by Initialise and to True only after ShowScreen's first Refresh; while it is
  ''' False, Refresh always reloads the main filters.
  ''' </summary>
  Property IsInitialised As Boolean = False
  ''' <summary>
  ''' Starts True, so once the filters are valid, Refresh shows the content panel.
  ''' </summary>
  Property IsFilterButtonClicked As Boolean = True

  Property SpawnParameters As SpawnParameters

#Region "Public Methods"

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False

    ClearAbortAndClose()

    Me.ScreenName = "SalesOrderLine_Pending.List"
    Me.ScreenTitle = "Pending Sales"

    Try
      ' Each object is created only when missing, so a repeated Initialise reuses them and the
      ' Controller does not attach its handlers twice. The order matters: Controller's constructor
      ' reads Fields and BusinessLogic, so both must exist before it.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      Me.Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As ScreenDataException
      ' A ScreenDataException carries its own error type and user message; any other exception is
      ' recorded under error type 19 with the exception itself.
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Runs on both success and failure, so an abort flag set by either catch reaches the main
      ' form.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .GridTab.ControlPermissions.ApplyPermissionType()

      .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .DispatchLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SaleByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    Me.Fields.Tabs.SuspendDrawing()

    ' Events are suppressed while the caches and grid are cleared, so the clearing does not
    ' trigger filter or grid handlers.
    Settings.WFSV.IsSuppressEvents = True

    'if we load a new screen then we want to reset the main filter cache items so that they get reloaded on the next refresh
    FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SaleByUID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SaleLocationID_CACHEITEM = Nothing

    Grid_DATA.CacheItem = Nothing
    Me.Fields.Grid.Clear()

    Settings.WFSV.IsSuppressEvents = False

    ' Refresh resumes the drawing suspended above. IsInitialised is set only after it returns, so
    ' this first Refresh always reloads the main filters.
    Refresh()
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Me.Fields.Tabs.SuspendDrawing()

      ' Filters are reloaded when the screen is not yet initialised, when the binder is dirty, or
      ' when the cached filter panel data is invalid. For example, after ShowScreen with a clean
      ' binder and valid filter data, the reload is skipped.
      If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

      ' Invalid filters hide the content and fall back to the default tab; valid filters show the
      ' content only when the filter button flag is set.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Me.Fields.Tabs.SelectDefaultTab(False)
      Else
        IsContentShowing = Me.IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' Only the Grid tab loads data, and its grids are refreshed only while the content panel is
      ' visible.
      Select Case Me.Fields.Tabs.SelectedTab
        Case "Grid"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If

      End Select

      ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      ' The filter panel collapses only when content is showing and auto-collapse is enabled;
      ' every other case expands it.
      If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If

      Me.Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Falls back to the first filter when no initial control is set.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus() 'make sure the control has focus
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Moves focus within the content panel to the next or previous tab-stop control, descending
    ' into child containers and wrapping at either end.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button, moves forward to the next tab-stop control in the
    ' expanded filter panel, which lands on the first filter.
    ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  Friend Sub SetContentPanelVisibility(isVisible As Boolean)

    With Me.Fields
      Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
      ' Without a content panel in the dock, neither the visibility nor the collapse button
      ' permission is changed.
      If contentPanel Is Nothing Then Exit Sub

      contentPanel.Visible = isVisible

      'turn off collapse button when the content panel is not showing
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Full
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
      End If

    End With
  End Sub

#End Region

#Region "Public Properties"

  Friend ReadOnly Property Screen
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control in the content panel is named "CancelButton".
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

#End Region

End Class
End Namespace
