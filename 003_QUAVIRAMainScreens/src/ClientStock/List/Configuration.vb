' Configures the client stock overview screen and coordinates its collaborators. Initialise builds
' the Fields, DataBinder, BusinessLogic, Controller and View, each given this configuration, then
' selects the default tab and initialises the view. Any failure is recorded through
' SetAbortAndClose and passed to MainForm.ScreenCriticalError. ShowScreen clears cached filter
' items and the grid, then calls Refresh while IsInitialised is still False, so the first refresh
' resets super filters and reloads the main filters. Refresh decides whether the content panel is
' visible, reloads the grid only for the grid tab, and then updates state, focus, menu counts and
' the filter panel; Initialise must run before ShowScreen or GetScreenView.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base

Namespace ClientStock.List
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration
#Region "To Be Overridden"
    ''' <summary>
    ''' Each collaborator is created in Initialise only when it is still Nothing, so calling
    ''' Initialise again reuses the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Stays False until ShowScreen's first Refresh has finished; while it is False, Refresh resets
    ''' super filter values and always reloads the main filters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Starts True, so once the filters are valid the content panel is shown by default; Refresh
    ''' copies this value into IsContentShowing.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Looks up the content panel on every read. Because it is typed Object, members such as
    ''' ActiveControl and SelectNextControl are resolved late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(
                CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
            Return Me._fields
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares the name of the content panel's active control with the literal
            ' "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Resetting the flag makes a re-initialised screen repeat the first-load path in Refresh.
        IsInitialised = False
        ' Clears any earlier abort so that the Finally block below reacts only to failures raised
        ' during this call.
        ClearAbortAndClose()
        ScreenName = "ClientStock.List"
        ScreenTitle = "Client Stock Overview"
        Try
            ' Fields must exist before Fields.Tabs is used below, and the view initialises only
            ' after every collaborator has been created.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            'SelectDefaultTab
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, ex:=ex)
        Finally
            ' Runs on both success and failure; the screen goes to the main form's critical-error
            ' handling only if a catch set the abort flag.
            If IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Applies the permission type to the toolbar buttons, the grid tab and each filter control
    ''' listed here; any control not listed is not handled by this method.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .RefreshClientStockButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterVarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()

            .IsWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsWooCommerceFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotWooCommerceFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNonZeroStockFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub
    Public Overrides Sub ShowScreen()
        ' Tab drawing stays suspended until Refresh calls ResumeDrawing at its end.
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the cached filter items and the grid are cleared, so
        ' clearing fires no handlers; they are re-enabled before Refresh so that it runs normally.
        Settings.WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        Settings.WFSV.IsSuppressEvents = False
        ' Refresh runs with IsInitialised still False, so super filters are reset and filters
        ' reloaded; the flag is set only afterwards.
        Refresh()

        IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()
            If IsInitialised = False Then
                Me.BusinessLogic.ResetSuperFilterValues()
            End If
            ' Filters are reloaded on first load, when the data binder reports changes, or when
            ' FILTER_PANEL_DATA.IsValid fails for the current Fields.
            If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                _dataBinder.RefreshMainFilters()
            End If
            ' Invalid filters hide the content panel whatever the value of IsFilterButtonClicked,
            ' and the tabs fall back to the default tab.
            If _dataBinder.Filters_IsValid = False Then
                'If no Main Tab is selected then don't show the content panel
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                'Otherwise make sure it's visible
                IsContentShowing = IsFilterButtonClicked
            End If
            ' This also switches whether the filter panel collapse button can be used.
            SetContentPanelVisibility(IsContentShowing)
            ' Only the grid tab has a refresh action; every other tab falls through the empty Case
            ' Else.
            Select Case Fields.Tabs.SelectedTab
                Case Fields.GridTab.Name
                    'Only refresh the selectedTab's Grid (not the content tabs), or if Filter button clicked
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                Case Else
            End Select
            ScreenWindow.ScreenPanel.FindPanelById(
                CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' State is refreshed after the grid so that it reflects the freshly loaded data.
            _businessLogic.RefreshState()

            SelectInitialControl()
            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
            ' The filter panel collapses only when content is showing and the WFSV auto-collapse
            ' setting is on; otherwise it expands. IsContentShowing is passed in both cases.
            If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If
            Fields.Tabs.ResumeDrawing()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, ex:=ex)
        Finally
            If IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns the layout built by the View created in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub
    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub
    ''' <summary>
    ''' Focuses InitialControl when one is set; otherwise focus moves into the expanded filter
    ''' panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            'Select the first filter.
            SelectFirstFilter()
        End If
    End Sub
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves focus forward or backward among the content panel's tab stops, including nested
        ' controls, and wraps at either end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstFilter()
        ' Starting from FilterPanelCollapseButton gives focus to the first tab stop after it in
        ' the expanded filter panel, wrapping if none follows.
        CType(ScreenWindow.ScreenPanel.FindPanelById(
            CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim c As CloudStreet.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            ' Returns without changing the collapse button's permission when the main form's dock
            ' has no content panel.
            If c Is Nothing Then Exit Sub
            CType(c, Control).Visible = isVisible
            If isVisible Then
                'You can now collapse filterpanel.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
            Else
                'Can't collapse when content panel is not visible.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Residual
            End If
        End With
    End Sub
End Class
End Namespace
