' Sets up and drives the Sales Analysis details screen. It builds the screen's collaborators once
' and passes each of them this instance, so they share its state. Initialise must run first,
' because it creates the Fields, data binder, business logic, controller and view that the other
' members read. ShowScreen clears the cached filter items and both grids with events suppressed,
' then calls Refresh, and only afterwards marks the screen as initialised. Refresh reloads the
' filters when needed, decides whether content is shown, fills the grid of the selected tab and
' sets the filter panel's state. Errors in Initialise and Refresh become an abort-and-close
' request, which the main form then reports.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine_SalesAnalysis.Details

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Stays False until the first Refresh run by ShowScreen has finished, so that pass always
    ''' reloads the main filters; Initialise sets it back to False.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Starts True, so valid filters show the content at once; Refresh copies it into
    ''' IsContentShowing only when the filters are valid.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Content panel object.
    ''' </summary>
    Friend ReadOnly Property Screen()
        Get
            ' The content panel is looked up on each access rather than stored;
            ' IsCancelButtonActive and SelectNextControl both go through it.
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

    ''' <summary>
    ''' Returns the Business Logic instance.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    ''' <summary>
    ''' Returns the Data Binding instance.
    ''' </summary>
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Returns the Fields instance.
    ''' </summary>
    Friend ReadOnly Property Fields() As Details.Fields
        Get
            ' _fields is created as Details.Fields in Initialise, so this cast only yields an
            ' instance once Initialise has run.
            Return CType(_fields, Details.Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control in the content panel has exactly this name.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        ' Initialisation starts from a clean state: the initialised flag is cleared so the next
        ' Refresh reloads the filters, and any earlier abort request is removed.
        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.ScreenName = "SalesOrderLine_SalesAnalysis.Details"
        Me.ScreenTitle = "Sales Analysis"

        Try

            ' Each collaborator is created only if it is missing, so a repeated Initialise reuses
            ' the existing instances; each one receives this configuration and shares state
            ' through it.
            If Me._fields Is Nothing Then
                Me._fields = New Details.Fields(Me)
            End If

            If Me._customMethods Is Nothing Then
                Me._customMethods = New CustomMethods(Me)
            End If

            If Me._dataBinder Is Nothing Then
                Me._dataBinder = New DataBinder(Me)
            End If

            If Me._businessLogic Is Nothing Then
                Me._businessLogic = New BusinessLogic(Me)
            End If

            If Me._controller Is Nothing Then
                Me._controller = New Controller(Me)
            End If

            If Me._view Is Nothing Then
                Me._view = New View(Me)
            End If

            ' Runs only after every collaborator exists; the default tab is selected before the
            ' view is initialised.
            Me._customMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab(True)

            Me._view.Initialise()

        Catch ex As ScreenDataException
            ' Screen data errors carry their own type, message, parameter text and user message
            ' into the abort request.
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(19, , ex)
        Finally
            ' Runs on success too, but reports a critical error only when one of the catches has
            ' set the abort flag.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        ' Applies the configured permission type to each export button, tab and filter control in
        ' turn; a filter control not listed here does not get its permission applied by this
        ' method.
        With Me.Fields

            .ExportSalesAnalysisButton.ControlPermissions.ApplyPermissionType()

            .ExportEmailListButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .SalesAnalysis_EmailAddressTab.ControlPermissions.ApplyPermissionType()

            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()

            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .ClientPriceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .FilterSaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .DispatchLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .IsTilburyDispatchFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .DeliveryMethodIDFilterComboBox.ControlPermissions.ApplyPermissionType()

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

            .ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .RegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .VarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .MinProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()

            .MaxProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()

            .FilterOrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .SaleByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .PaymentMethodIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .IsNotDeliveryFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsDeliveryFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsCreditFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With


    End Sub

    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended until Refresh resumes it near its end, so the clearing below and
        ' the refresh paint together.
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed only while the cached items and grids are reset, and are enabled
        ' again before Refresh runs.
        WFSV.IsSuppressEvents = True

        ' Each filter's cached item is cleared, so the filters are rebuilt from scratch when
        ' Refresh reloads them.
        FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.RegionID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.VarietyID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SaleByUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = Nothing

        ' Each grid's cache item is dropped along with its rows.
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing
        Me.Fields.SalesAnalysis_EmailAddressGrid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False during this call, which forces RefreshMainFilters; setting
        ' it afterwards lets later refreshes skip that step when nothing has changed.
        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded unless all three hold: the screen is initialised, the binder is
            ' not dirty, and the filter panel data is valid. For example, on the first pass
            ' IsInitialised is False, so they reload; later, with a clean binder and valid data,
            ' the reload is skipped; a dirty binder alone forces it again.
            If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse
                Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                Me._dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content and go back to the default tab, whatever
            ' IsFilterButtonClicked holds.
            If Not _dataBinder.Filters_IsValid Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the grids of the selected tab are refreshed, and only while content is showing;
            ' a tab with any other name refreshes nothing here.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                Case "SalesAnalysis_EmailAddress"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_SalesAnalysis_EmailAddressTab(Nothing, Nothing)
                    End If
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' Runs after the grid refresh, and focus is set only after that.
            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and auto-collapse is
            ' switched on; otherwise it expands, and the showing flag is passed in either case.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            ' Skipped if anything above throws; in that case the catches request abort-and-close
            ' instead.
            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(19, , ex)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        ' Builds the layout through the view, so Initialise must already have created _view.
        Return Me._view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()

        ' Tab navigation does nothing until both Fields and its Tabs exist.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If

    End Sub

    Public Overrides Sub SelectPrevious()

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If

    End Sub

    Public Overrides Sub SelectInitialControl()

        ' A configured initial control takes focus; without one, focus goes to the first filter.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves to the next or previous tab-stop control in the content panel, entering nested
        ' containers and wrapping around at either end.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Searching starts just after the collapse button in the expanded filter panel and moves
        ' forward, so focus lands on the first tab-stop control that follows it.
        CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(
            Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Me.Fields

            Dim ContentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            ContentPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

            ' When the dock has no content panel, both the visibility and the collapse button's
            ' permission are left unchanged.
            If ContentPanel Is Nothing Then
                Exit Sub
            End If

            ContentPanel.Visible = isVisible

            ' The collapse button gets full permission only while content is visible, and is
            ' read-only otherwise.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.InsertUpdateDelete
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If

        End With


    End Sub

End Class

''' <summary>
''' Holds whether a grid is invalid; the value can only be set through the constructor.
''' </summary>
Public Structure State

    Public Sub New(ByVal HasInvalidGrid As Boolean)
        Me.HasInvalidGrid = HasInvalidGrid
    End Sub

    Public ReadOnly Property HasInvalidGrid() As Boolean

End Structure

End Namespace
