' Runs a stock list screen whose helpers all share this one Configuration instance. Initialise
' creates the Fields, DataBinder, BusinessLogic, Controller and View helpers if they are absent,
' and turns any exception into an abort-and-close. ShowScreen clears the cached filter and grid
' data and then calls Refresh. Refresh decides whether the content panel is shown, using filter
' validity, the spawn parameters and whether the filter button has been pressed, then reloads the
' grid tab, state, focus and filter panel. Controller subscribes BusinessLogic handlers to the
' control events, and State carries a single grid flag.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Stock_Location.List

    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Stays False from Initialise until ShowScreen's Refresh has finished. Refresh uses it to
        ''' force a rebuild of the main filters and to hide the content panel on first show when
        ''' there is no spawn call value.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Once True, every later Refresh with valid filters shows the content panel. Within this
        ''' class it is only ever set to True, in Refresh.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        ''' <summary>
        ''' Refresh reads this without a null check, so Initialise must have run first.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

#Region "Overrides"

        Public Overrides Sub Initialise(ByVal spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ' This cast runs before the Try, so a spawn object of another type raises
            ' InvalidCastException to the caller instead of aborting the screen.
            Me.SpawnParameters = CType(spawnParams, SpawnParameters)
            IsInitialised = False
            ' Clears any abort flag from an earlier run, so the Finally check below reflects only
            ' this initialisation.
            ClearAbortAndClose()
            ScreenName = "Stock_Location.List"
            ScreenTitle = "Depot Stock"
            Try
                ' The order matters: Controller's constructor reads Fields and BusinessLogic, so
                ' both must exist before it. The null guards make a repeated Initialise reuse the
                ' existing helpers, which also keeps Controller from attaching its handlers twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and these are passed through to the abort.
                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
            Finally
                ' The Finally block runs on success too, but the critical-error report is raised
                ' only when an abort flag has been set.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each button and filter control. The filter
        ''' panel's collapse button is not in this list; its modal permission is set in
        ''' SetContentPanelVisibility instead.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .RefreshCurrentStockButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .RegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ProductVarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HasStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the caches and grid are cleared, so the resets do not
            ' fire the BusinessLogic change handlers.
            WFSV.IsSuppressEvents = True
            ' Dropping these cache items means no filter selection cached from an earlier showing
            ' carries into this one.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.RegionID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            ' Events are re-enabled before Refresh, so any control changes Refresh makes raise
            ' their handlers normally.
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Because this is set only after Refresh, the first Refresh always sees IsInitialised
            ' as False.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' The main filters are rebuilt on first show, when the binder is dirty, or when
                ' the cached filter panel data no longer validates against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()
                ' Example: on first show with no spawn call value, IsInitialised is False, so the
                ' content is hidden even if the filters are valid. On a later refresh with valid
                ' filters, the content shows only if IsFilterButtonClicked is True. A spawn with a
                ' visible filter value sets that flag, so the content shows at once.
                If Not _dataBinder.Filters_IsValid() OrElse
                    (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)
                ' Only the Grid tab has a refresh path. Its grids load only while the content
                ' panel is visible, and the handler is called with Nothing for the sender and the
                ' event arguments.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select
                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The menu items are refreshed only when the RENNONOR flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' The filter panel collapses only when the content is showing and auto-collapse is
                ' on; in every other case it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' The layout panel is built by View.CreateScreen, so _view must already exist from
            ' Initialise.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Key handling is delegated entirely to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' These guards allow tab navigation to be requested before Initialise has created
            ' Fields and its Tabs.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focus goes to InitialControl when one is set; otherwise it goes to the first filter.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub
#End Region
#Region "Control"

        ''' <summary>
        ''' Because this is typed Object, the calls made through it (ActiveControl,
        ''' SelectNextControl) are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' <summary>
        ''' The active control's Name is read directly, so this expects the content panel to have an
        ''' active control.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ''' <summary>
        ''' Moves focus among tab stops inside nested containers of the content panel, wrapping from
        ''' the last control back to the first.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control,
                 ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starts from the collapse button and moves forward with wrap, so focus lands on the first
        ''' tab stop after that button in the expanded filter panel.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' When the dock has no content panel, this returns without touching the collapse button's
        ''' permission.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel Is Nothing Then Exit Sub
                contentPanel.Visible = isVisible
                If isVisible Then
                    ' The collapse button is usable only while there is content to show in place
                    ' of the filter panel.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Available
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NotAvailable
                End If
            End With
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' An immutable value whose only flag records whether the grid has no data.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData As Boolean

        Public Sub New(ByVal HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub
    End Structure

    ''' <summary>
    ''' Has only a constructor that subscribes handlers. No handler is removed here, so each one
    ''' stays attached for as long as the controls live.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                ' Screen buttons 
                AddHandler .Fields.RefreshCurrentStockButton.Click, AddressOf .BusinessLogic.RefreshCurrentStockButton_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                ' Button clicks inside the grid are routed to a single BusinessLogic handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                ' Collapse / expand
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' The collapse and expand buttons each get their own handler, separate from Filter
                ' and Clear.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' Filters 
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                ' Pressing Enter in the search box acts like clicking the Filter button. The combo
                ' boxes and selectors below follow the same pattern, but the check boxes have no
                ' Enter handler.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each check box filter reacts to its toggle-state change through its own handler.
                AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
                ' A selector has two parts: typing raises TextChanged, while its separate button
                ' raises a Click with its own handler.
                AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
                AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.RegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.RegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
                AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
                AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ProductVarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductVarietyIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductVarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.HasStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasStockFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With
        End Sub

    End Class

End Namespace
