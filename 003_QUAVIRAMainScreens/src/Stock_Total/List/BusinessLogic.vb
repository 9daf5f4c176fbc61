' Runs a filterable total-stock list screen: filter controls, a result grid, toolbar buttons and
' keyboard shortcuts all work through one shared Configuration that holds the fields, the data
' binder, the abort state and Refresh. Each filter-change handler follows the same order: set the
' Filter button's modal permission from Filters_IsValid, drop the cached grid data, hide the
' content panel once the screen is initialised, then call RefreshState so the toolbar buttons
' match a freshly built State. Results only come back when FilterButton_Click sets
' IsFilterButtonClicked and calls Refresh. Supplier, product type and category changes reload the
' combo that depends on them, and the grid buttons open related screens for a row's product. The
' change handlers, KeyDown and RefreshState turn exceptions into SetAbortAndClose and, in their
' Finally block, pass an aborted screen to ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.Reporting.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace Stock_Total.List
''' <summary>
''' Keeps no screen data of its own apart from the last computed State. Every read and write goes
''' through _cfg, so it has to be built with the screen's Configuration before any of its handlers
''' are wired up or raised.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' The screen configuration shared with the rest of the screen. It is set once in the
    ''' constructor, and every handler uses it to reach Fields, DataBinder, the abort flag, Refresh
    ''' and, through _cfg.BusinessLogic, the business logic object the configuration refers to.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The last State built by GetState. It is replaced on every RefreshState call and stays
    ''' Nothing until the first call, so anything reading CurrentState before then gets Nothing.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only access to _currentState for the rest of the assembly. It describes the filters and
    ''' grid data as they stood at the last RefreshState, not necessarily as they stand now.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration and reads nothing from it, so the screen's fields do not need
    ''' to exist yet when the object is created.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#Region "Button Click"
        ''' <summary>
        ''' Opens the purchase-order editor as a dialog, pre-filled with the current user and the
        ''' supplier and quote chosen in the filters, and with item generation switched on.
        ''' RefreshState lowers this button to Selectable unless a supplier, a quote and grid rows
        ''' are all present, which is why those filter values are passed straight through.
        ''' </summary>
        Public Sub ADDPURCHASEORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            Dim newPOScreenResult = APP.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Editor.Configuration),
                                                            New QUAVIRA.Main.Screens.PurchaseOrder.Editor.SpawnParameters With {.GenerateItems = True,
                                                                                                                  .PurchaseByUID = WFSV.CurrentUser.UserID,
                                                                                                                  .SupplierID = _cfg.Fields.FilterSupplierID,
                                                                                                                  .SupplierQuoteID = _cfg.Fields.FilterSupplierQuoteIDFilterComboBox.SelectedValue})
            ' The dialog's Fields are cast to the editor's own Fields type. A different type
            ' throws InvalidCastException, and this handler has no Try block to catch it.
            Dim poEditorFields = DirectCast(newPOScreenResult.Fields, QUAVIRA.Main.Screens.PurchaseOrder.Editor.Fields)
            ' The details screen opens only when the dialog was not cancelled and the editor
            ' produced a purchase order ID. A non-cancel result that leaves PurchaseOrderID empty
            ' opens nothing.
            If newPOScreenResult.Result <> DialogResult.Cancel AndAlso poEditorFields.PurchaseOrderID.HasValue Then
                ' Opens the details screen of the order just created, identified by the ID read
                ' back from the editor's fields.
                MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Details.Configuration),
                                    New QUAVIRA.Main.Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = poEditorFields.PurchaseOrderID}, False)
            End If
            '-
        End With

    End Sub
    ''' <summary>
    ''' Reaches RefreshCurrentStock through _cfg.BusinessLogic instead of calling it directly. Its
    ''' Boolean result is ignored because that method already shows its own success or error
    ''' message.
    ''' </summary>
    Public Sub RefreshCurrentStockButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            _cfg.BusinessLogic.RefreshCurrentStock()
            '-
        End With

    End Sub
    ''' <summary>
    ''' Builds the Excel total-stock report from the filter controls' current values, not from the
    ''' grid's cached rows. An export made after a filter change but before pressing Filter
    ''' therefore follows the new filter values. RefreshState keeps this button Selectable while
    ''' there is no grid data.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            Try
                ' Arguments are positional and must follow the Report constructor's order: search
                ' text, supplier, quote, type, category, subcategory, tag, the eight product
                ' flags, producer, product, vintage, the three duty-paid flags, the active flag
                ' and the stock-item flag. Each checkbox is read through IsChecked.Value.
                Dim report = New QUAVIRA.Common.Reports.TotalStock.Excel.Report(.DBSearchTextFilterTextBox.Value, .FilterSupplierID, .FilterSupplierQuoteIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductTagIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .VintageFilterTextBox.Value, .IsDutyPaidStockRequiredFilterCheckBox.IsChecked.Value, .HasDutyPaidStockFilterCheckBox.IsChecked.Value, .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked.Value, .IsActiveFilterCheckBox.IsChecked.Value, .IsStockItemFilter)
                Dim helper = New ReportHelper(report)
                ' OpenAsExcel reports failure through its Boolean result and ErrorMessage instead
                ' of throwing, so a False result shows that message and the handler returns
                ' normally, without logging anything.
                If Not helper.OpenAsExcel(Nothing, Nothing) Then _
                    MessageBoxHelper.ShowOK(helper.ErrorMessage, False)
                '-
            Catch ex As QUAVIRA.Common.Structures.CacheItemException
                ' A CacheItemException is logged, and the user sees its user-facing message
                ' instead of the raw exception text.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
            Catch ex As Exception
                ' Anything other than a CacheItemException is logged and its message is shown;
                ' no file is produced.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
            End Try
        End With

    End Sub

#End Region

    ''' <summary>
    ''' Screen-level keyboard shortcuts. Each recognised combination exits as soon as its branch is
    ''' done, so at most one action runs per key press. Keys that match no branch fall through with
    ''' no effect.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        '-
        Try
            With _cfg
                ' F11 and Alt+C only return at once and take no action here. In the Alt tests the
                ' comparison binds before And, so each reads as e.Alt And (e.KeyCode = key).
                If e.KeyCode = Keys.F11 Then
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub
                ElseIf e.KeyCode = Keys.F4 Then
                    '-
                    If APP.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        ' A zero-width expanded-filter column means the filter panel is collapsed,
                        ' so F4 highlights the Expand button; any other width highlights Collapse.
                        ' F4 only highlights the button and does not toggle the panel itself.
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    '-
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    '-
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        ' Alt+F acts only when the Filter button's current permission is Full, so
                        ' the shortcut cannot run a search the button itself would refuse. The
                        ' button is focused first, then FilterButton_Click runs with Nothing for
                        ' both sender and arguments, which that handler never reads.
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    '-
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    '-
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        ' Alt+L mirrors Alt+F for the Clear button: Full permission is needed,
                        ' then focus moves and ClearFilterButton_Click runs.
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    '-
                    Exit Sub
                End If
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own error type, message, parameter text and user
            ' message, and all of them are passed on to SetAbortAndClose.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is recorded with error type 19 and the exception object itself.
            ' No user message is supplied here.
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs whether the try block succeeded or failed. The screen is handed to
            ' ScreenCriticalError only when one of the catches above has set the abort flag.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try
        '-

    End Sub

    ''' <summary>
    ''' Called when the grid tab needs data. The grid is initialised on first use, and its data is
    ''' reloaded unless all three conditions hold: the screen is initialised, the grid is not dirty
    ''' and the cached grid data is valid. Example: on the first visit IsInitialised is False, so
    ''' the And chain is False, the Not makes it True, and Refresh_Grid runs.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg
            '-
            If Not .Fields.Grid.IsInitialised Then _
                .Fields.Grid.Initialise()
            '-
            If Not (.IsInitialised AndAlso Not .Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then

                ' Only after a reload is the grid's dependency permission raised to Full. When the
                ' reload is skipped, the grid keeps whatever dependency permission it already had.
                .DataBinder.Refresh_Grid()
                '-
                .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full

            End If
            '-
        End With

    End Sub

    ''' <summary>
    ''' Dispatches the grid's row buttons by name. Every case opens a related screen for the row's
    ''' ProductID and exits at once if that cell is Nothing, so empty rows do nothing. A button name
    ''' with no matching case is ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            '-
            Select Case buttonName

                ' Case labels must match the grid's button names exactly. Stock-manage and
                ' product-price also pass StockTypeID 1, supplier-price also passes the supplier
                ' and quote from the filters, and stock-movement also passes IsCurrent, IsOurStock
                ' and the row's ProductTypeID.
                Case "GRID_VIEWSTOCK_LOCATIONBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(Stock_Location.List.Configuration), New Stock_Location.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
                    '-

                Case "GRID_VIEWSTOCK_MANAGEBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(Stock_Manage.List.Configuration), New Stock_Manage.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .StockTypeID = 1}, False)
                    '-

                Case "GRID_VIEWPRODUCTPRICEBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(ProductPrice.List.Configuration), New ProductPrice.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .StockTypeID = 1}, False)
                    '-

                Case "GRID_VIEWSUPPLIERPRICEBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(SupplierPrice.List.Configuration), New SupplierPrice.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .SupplierID = _cfg.Fields.FilterSupplierID, .SupplierQuoteID = _cfg.Fields.FilterSupplierQuoteIDFilterComboBox.SelectedValue}, False)
                    '-

                Case "GRID_EDITPRODUCTBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Product.Details.Configuration), New QUAVIRA.Main.Screens.Product.Details.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
                    '-

                Case "GRID_VIEWSTOCKTARGETBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(StockTarget.List.Configuration), New StockTarget.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
                    '-

                Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), New Stock_Movement.List.SpawnParameters With {.IsCurrent = True, .IsOurStock = True, .ProductID = row.Value(Fields.Grid_Columns.ProductID), .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID)}, False)
                    '-

                Case "GRID_VIEWSALESORDERLINE_PENDINGBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(SalesOrderLine_Pending.List.Configuration), New SalesOrderLine_Pending.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
                    '-

                Case "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
                    '-
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
                    '-
                    APP.MainForm.OpenScreen(GetType(PurchaseOrderLine_Analysis.List.Configuration), New PurchaseOrderLine_Analysis.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
                    '-
            End Select
            '-
        End With

    End Sub

    ''' <summary>
    ''' A double-click routes to the stock-manage button, but only when the dropdown menu item at
    ''' index 1 could itself be used. That means Full permission, or Edit permission on an item that
    ''' is neither a data action nor modal. Example: an item with Edit permission and IsDataAction
    ''' True makes the double-click do nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

        With _cfg.Fields

            If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.Full _
           OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.Edit _
               AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).IsDataAction _
               AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.IsModal) Then _
                    Grid_ButtonClick(sender, "GRID_VIEWSTOCK_MANAGEBUTTON", row)

        End With

    End Sub

#Region "Button Click"

    ''' <summary>
    ''' Runs the search. Dropping the cached grid data makes the next load fetch again, and
    ''' IsFilterButtonClicked is set before Refresh so the refresh sees it. Every filter-change
    ''' handler sets the flag back to False once the screen is initialised.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            Grid_DATA.CacheItem = Nothing
            '-
            _cfg.IsFilterButtonClicked = True
            '-
            _cfg.Refresh()
            '-
        End With

    End Sub
    ''' <summary>
    ''' Restores every filter to its default and refreshes. All text, combo and selector values are
    ''' emptied and the flags unchecked, except IsActive and IsStockItemFilter, which are set to
    ''' True. Replacing SpawnParameters with a new instance also discards whatever parameters the
    ''' configuration held from when the screen was opened.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        '-
        With _cfg.Fields
            '-
            Grid_DATA.CacheItem = Nothing
            '-
            _cfg.SpawnParameters = New SpawnParameters
            '-
            .DBSearchTextFilterTextBox.Value = Nothing
            ' The supplier is stored twice, once as the ID used by the report, the dialogs and
            ' GetState and once as the selector's display text, so both are cleared together.
            .FilterSupplierID = Nothing
            .FilterSupplierIDFilterSelector.Value = Nothing
            ' Clearing the quote value and the type, category, subcategory and tag values leaves
            ' the dependent combos without a selected parent value.
            .FilterSupplierQuoteIDFilterComboBox.SelectedValue = Nothing
            .ProductTypeIDFilterComboBox.SelectedValue = Nothing
            .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
            .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
            .ProductTagIDFilterComboBox.SelectedValue = Nothing
            .IsOrganicFilterCheckBox.IsChecked = False
            .IsBiodynamicFilterCheckBox.IsChecked = False
            .IsFineWineFilterCheckBox.IsChecked = False
            .IsSparklingFilterCheckBox.IsChecked = False
            .IsVegetarianFilterCheckBox.IsChecked = False
            .IsVeganFilterCheckBox.IsChecked = False
            .IsAgencyFilterCheckBox.IsChecked = False
            .IsVindiesFilterCheckBox.IsChecked = False
            .ProducerIDFilterComboBox.SelectedValue = Nothing
            ' Same pairing as the supplier: the product ID and the selector's display text are
            ' cleared together so they cannot disagree.
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing
            .VintageFilterTextBox.Value = Nothing
            .IsDutyPaidStockRequiredFilterCheckBox.IsChecked = False
            .HasDutyPaidStockFilterCheckBox.IsChecked = False
            .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked = False
            ' Active and stock-item default to True, so a cleared screen still filters on these
            ' two, unlike the other flags, which default to False.
            .IsActiveFilterCheckBox.IsChecked = True
            .IsStockItemFilter = True

            ' Cleared explicitly instead of relying on the change handlers raised by the resets
            ' above, because those handlers only clear it once the screen is initialised.
            _cfg.IsFilterButtonClicked = False
            '-
            _cfg.Refresh()
            '-
        End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel and then moves keyboard focus into the content area, so the focus
    ''' does not stay on a hidden filter.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        '-

        APP.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' FindPanelById's result is cast to TableLayoutPanel and its Controls(0) is read. The
        ' content panel must be of that type and hold at least one control, or this line throws.
        ' SelectNextControl starts from that first child.
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub
    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter, the reverse of the collapse
    ''' handler.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        '-

        APP.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "Selector Click"

    ''' <summary>
    ''' Opens the supplier selector dialog with no supplier preselected. On cancel, both the stored
    ''' supplier ID and the selector text keep their previous values.
    ''' </summary>
    Public Sub FilterSupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            Dim supplierSelectorResult = APP.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Supplier.Selector.Configuration),
                                                                 New QUAVIRA.Main.Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
            If Not supplierSelectorResult.Result = DialogResult.Cancel Then
                ' The ID is stored before the display text. If setting Value raises
                ' FilterSupplierIDFilterSelector_TextChanged, that handler reads FilterSupplierID
                ' to load the quotes, so it must already hold the new supplier.
                .FilterSupplierID = DirectCast(supplierSelectorResult.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierID
                .FilterSupplierIDFilterSelector.Value = DirectCast(supplierSelectorResult.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierName
            End If
            '-
        End With

    End Sub

    ''' <summary>
    ''' Opens the product selector narrowed by the current attribute filters: the six product flags,
    ''' type, category, subcategory, tag and vintage. Agency, Vindies, producer and supplier are not
    ''' passed to it.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            '-
            Dim productSelectorResult = APP.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration),
                                                                New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {.Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
                                                                                                                          .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
                                                                                                                          .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
                                                                                                                          .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
                                                                                                                          .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
                                                                                                                          .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
                                                                                                                          .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                                                                                                                          .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                                                                          .Main_ProductTagID = _cfg.Fields.ProductTagIDFilterComboBox.SelectedValue,
                                                                                                                          .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                                                                                                                          .Main_Vintage = _cfg.Fields.VintageFilterTextBox.Value,
                                                                                                                          .ProductID = Nothing})
            If Not productSelectorResult.Result = DialogResult.Cancel Then
                ' Same order as the supplier selector: ProductID first, then the display name,
                ' whose change may raise ProductIDFilterSelector_TextChanged.
                .ProductID = DirectCast(productSelectorResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = DirectCast(productSelectorResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
            End If
            '-
        End With

    End Sub

#End Region


#Region "Textbox DBSearchTextFilterTextBox_TextChanged"

    ''' <summary>
    ''' Search-text change. Like every filter-change handler below, it works in four steps: set the
    ''' Filter button's modal permission from Filters_IsValid, drop the cached grid data, hide the
    ''' results once the screen is initialised, then recompute the toolbar state.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Full when the data binder accepts the current filters, otherwise Selectable.
                    ' The check runs again on every change, so the button always follows the
                    ' latest values.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    ' Guarded by IsInitialised, so values assigned while the screen is first being
                    ' set up neither hide the content nor reset the flag. After that, any change
                    ' hides the stale results until Filter is pressed again.
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

#End Region

#Region "Textbox FilterSupplierIDFilterSelector_TextChanged"

    ''' <summary>
    ''' A supplier change rebuilds the quote combo for the new supplier. The selected quote is
    ''' cleared first because a quote from the previous supplier cannot stay selected.
    ''' </summary>
    Public Sub FilterSupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .FilterSupplierQuoteIDFilterComboBox.SelectedValue = Nothing
                ' With a supplier set, its quotes are fetched and loaded and the combo gets Full
                ' dependency permission. Without one, the combo is emptied and dropped to Edit.
                ' Example: ClearFilterButton_Click sets FilterSupplierID to Nothing, so this
                ' branch empties the quote list.
                If .FilterSupplierID.HasValue Then
                    FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM = rennonor.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, .FilterSupplierID, Nothing)
                    ' A failed fetch becomes a ScreenDataException built from the cache item. The
                    ' catch below turns it into an abort of the screen.
                    If Not FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM.Success Then _
                        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM, False, False)
                    '-
                    WFSV.IsSuppressEvents = True
                    ' Event suppression is raised just before Initialize replaces the combo's
                    ' items and lowered right after, so it covers only the reload and not the rest
                    ' of this handler.
                    .FilterSupplierQuoteIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
                    WFSV.IsSuppressEvents = False
                    '-
                    .FilterSupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    .FilterSupplierQuoteIDFilterComboBox.Clear()
                    .FilterSupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

#End Region

#Region "ComboBox FilterSupplierQuoteIDFilterComboBox_SelectedValueChanged"

    ''' <summary>
    ''' A quote change resets only the shared filter state and touches no other control. It still
    ''' matters to RefreshState, because Add Purchase Order needs a quote.
    ''' </summary>
    Public Sub FilterSupplierQuoteIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

#End Region

#Region "Product Filter Changed"

    ''' <summary>
    ''' A product-type change reloads the categories for the new type and clears the chosen product.
    ''' The category selection is cleared before the list is replaced.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                ' With a type selected, its categories are fetched, a failed fetch throws
                ' ScreenDataException, and the combo gets Full dependency permission. With no
                ' type, the category combo is emptied and set to Edit.
                If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = rennonor.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then _
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
                    '-
                    WFSV.IsSuppressEvents = True
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    WFSV.IsSuppressEvents = False
                    '-
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    .ProductCategoryIDFilterComboBox.Clear()
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                ' The product is cleared as both ID and selector text, and the product selector
                ' button is raised to Full dependency permission so a product can be picked again
                ' under the changed attributes.
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
    ''' <summary>
    ''' A category change reloads the subcategories for that category and clears the chosen product.
    ''' It works the same way as the type handler, one level down.
    ''' </summary>
    Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                ' With a category, its subcategories are fetched and loaded with events
                ' suppressed. With none, the subcategory combo is emptied and dropped to Edit.
                If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = rennonor.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then _
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
                    '-
                    WFSV.IsSuppressEvents = True
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    WFSV.IsSuppressEvents = False
                    '-
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                    '-
                Else
                    .ProductSubCategoryIDFilterComboBox.Clear()
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The subcategory has no dependent combo, so a change here only clears the chosen product and
    ''' resets the shared filter state.
    ''' </summary>
    Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The tag also narrows the product selector, so a change clears the product already chosen
    ''' under the old tag.
    ''' </summary>
    Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The Organic flag is passed to the product selector, so a change clears the chosen product
    ''' along with the usual resets.
    ''' </summary>
    Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The Biodynamic flag is handled like Organic: the product chosen under the old value is
    ''' cleared.
    ''' </summary>
    Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The Fine Wine flag is one of the selector's narrowing inputs, so a change clears the product
    ''' ID and its display text.
    ''' </summary>
    Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The Sparkling flag is handled the same way, clearing the product and re-enabling the product
    ''' selector button.
    ''' </summary>
    Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The Vegetarian flag clears the chosen product, like the other selector flags.
    ''' </summary>
    Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The Vegan flag clears the chosen product, like the other selector flags.
    ''' </summary>
    Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the flags above, Agency is not passed to the product selector, and a change leaves
    ''' the chosen product in place.
    ''' </summary>
    Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Vindies, like Agency, only resets the shared filter state and keeps the chosen product.
    ''' </summary>
    Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The producer is not a product-selector input either, so a change keeps the chosen product.
    ''' </summary>
    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Raised when the product selector text changes, including when other handlers clear it. It
    ''' does not touch ProductID, which the caller has already set or cleared.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Vintage is passed to the product selector, so a change clears the chosen product. Range
    ''' checking happens separately when focus leaves the box.
    ''' </summary>
    Public Sub VintageFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                .ProductID = Nothing
                '- dodgy code -
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub


#End Region

#Region "Toggle_Switch IsSelectedValueChanged"

    ''' <summary>
    ''' The duty-paid and active toggles below only reset the shared filter state. None of them
    ''' touches the chosen product or any other control.
    ''' </summary>
    Public Sub IsDutyPaidStockRequiredFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The has-duty-paid-stock flag is only read by the report and the data binder, so a change
    ''' needs no other work.
    ''' </summary>
    Public Sub HasDutyPaidStockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The recent-low-duty-paid flag only resets the shared filter state, like the other duty-paid
    ''' toggles.
    ''' </summary>
    Public Sub IsRecentLowDutyPaidStockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The active flag defaults to True after a clear, but it is handled here like any other
    ''' toggle.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                '-
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
                '-
                Grid_DATA.CacheItem = Nothing
                '-
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    '-
                    _cfg.SetContentPanelVisibility(False)
                End If
                '-
                RefreshState()
                '-
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try

    End Sub
#End Region

#Region "Textbox Leave"

    Public Sub VintageFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
        '-
        With _cfg.Fields
            '-
            If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                ' Runs when focus leaves the vintage box. A value below MinValue or above MaxValue
                ' is reported and cleared, and the second check tests for Nothing again, so a
                ' value cleared by the first check is not reported twice. The format string prints
                ' the bound without decimals or group separators: a MinValue of 1900, for example,
                ' shows as 'Vintage' cannot be less than 1900.
                MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue), False)
                .VintageFilterTextBox.Value = Nothing
            End If
            If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue), False)
                .VintageFilterTextBox.Value = Nothing
            End If
            '-
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Builds a State from three booleans: no supplier filter, no quote filter, and no grid data.
    ''' There is no grid data when the cache item is Nothing or GeneralHelpers.IsEmpty reports its
    ''' data as empty. The arguments are positional, so their order must match State's constructor.
    ''' </summary>
    Protected Function GetState() As State
        '-
        With _cfg.Fields
            '-
            Return New State(Not .FilterSupplierID.HasValue,
                               Not .FilterSupplierQuoteIDFilterComboBox.SelectedValue.HasValue, Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)
                           )
            '-
        End With
    End Function

    ''' <summary>
    ''' Recomputes State and reapplies the toolbar permissions. Each button's state permission is
    ''' reset first and only then lowered, so a condition that has cleared since the last call no
    ''' longer holds a button down. Apply runs last, after all the lowering is done.
    ''' </summary>
    Public Sub RefreshState()
        '-
        Try
            '-
            With _cfg.Fields
                ' _currentState is assigned before any permission work, so CurrentState already
                ' holds the new values even if a later step throws.
                _currentState = GetState()
                '-
                .GridTab.ControlPermissions.ResetState()
                '-
                .AddPurchaseOrderButton.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()
                '-
                If _currentState.HasNoFilterSupplierIDFilter Then
                    ' Any one missing condition is enough to lower Add Purchase Order, and all
                    ' three ifs set the same value, so their order does not matter. Example:
                    ' supplier set, quote empty, grid with rows gives
                    ' HasNoFilterSupplierQuoteIDFilter True, so Add becomes Selectable while
                    ' Export keeps its reset state.
                    .AddPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Selectable
                End If
                If _currentState.HasNoFilterSupplierQuoteIDFilter Then
                    .AddPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Selectable
                End If
                If _currentState.HasNoGridData Then
                    .AddPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Selectable
                End If
                ' Export depends only on grid data. A supplier or quote may be missing and the
                ' report can still be exported once rows are loaded.
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Selectable
                End If
                '-
                .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                ' The grid tab is reset and re-applied but has no state rule of its own here, so
                ' only its other permission settings, such as the dependency permission set after
                ' a grid refresh, decide it.
                .GridTab.ControlPermissions.ApplyPermissionType()
                '-
            End With
            '-
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            Else
            End If
        End Try
        '-
    End Sub
    ''' <summary>
    ''' Runs the ProductLocation_Populate procedure, then refreshes the screen whether or not the
    ''' procedure succeeded. Returns True only when it succeeded, and only then is the confirmation
    ''' box shown. A failure shows its user message first, so the user sees exactly one message box
    ''' either way.
    ''' </summary>
    Friend Function RefreshCurrentStock() As Boolean

        With _cfg.Fields
            ' Starts True and is set False only by a failed procedure. The refresh that follows
            ' cannot change it.
            Dim returnSuccess As Boolean
            '-
            returnSuccess = True
            '- Get Stock information -
            Dim provListStock As ProcResult = rennonor.DataLayer.ProductLocation_Populate.Execute(Nothing)
            If provListStock.Success = False Then
                returnSuccess = False
                ' Only non-validation failures are logged, but every failure, validation or not,
                ' shows its user message.
                If provListStock.IsNotValidation Then MainForm.LogScreenProcResultError(provListStock)
                '-
                MessageBoxHelper.ShowOK(provListStock.UserErrorMessage(Nothing, Nothing), False)
            End If
            '-
            _cfg.Refresh()
            '-
            If returnSuccess Then MessageBoxHelper.ShowOK("Current stock data has been refreshed", False)
            '-
            Return returnSuccess
        End With

    End Function

End Class
End Namespace
