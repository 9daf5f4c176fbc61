' Drives a retail stock screen with two tabs, a plain grid and a categorised grid, both fed by one
' filter panel whose controls sit on the configuration's Fields. Each filter edit re-checks filter
' validity and clears both grids' cached data. Once the screen is initialised, an edit also hides
' the content panel. It then calls RefreshState, which rebuilds the State from whether both caches
' are empty and gates the two Excel exports. The filter button flags IsFilterButtonClicked and
' asks the configuration to Refresh. Grid buttons and double clicks open related screens keyed by
' the row's ProductID. Errors in the change, keyboard and state handlers go to SetAbortAndClose,
' and a Finally block raises the critical error screen whenever the abort flag is set.
Option Explicit On
Option Infer On

#Region "Imports"

Imports CloudStreet.Reporting.Base
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.ValueObjects
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.BondedStock
Imports QUAVIRA.Main.Screens.ClientPrice
Imports QUAVIRA.Main.Screens.Product
Imports QUAVIRA.Main.Screens.ProductPrice
Imports QUAVIRA.Main.Screens.PurchaseOrderLine_Analysis
Imports QUAVIRA.Main.Screens.SalesOrderLine_Pending
Imports QUAVIRA.Main.Screens.Stock_Location
Imports QUAVIRA.Main.Screens.Stock_Manage
Imports QUAVIRA.Main.Screens.Stock_Movement
Imports QUAVIRA.Main.Screens.Stock_Total
Imports QUAVIRA.Main.Screens.Supplier
Imports CloudStreet.Reporting.Interfaces
Imports QUAVIRA.Main.Screens.Movement_RetailStock.Details
Imports QUAVIRA.Common.Reports.RetailStock_Categorised

#End Region

Namespace Movement_RetailStock.Details

    ''' <summary>
    ''' One instance serves one Configuration. Its only fields are that configuration and the last
    ''' computed state, so filter values live solely in the controls on _cfg.Fields and are read
    ''' from there each time a handler runs.
    ''' </summary>
    Public Class BusinessLogic

#Region " CONSTRUCTOR "

        ''' <summary>
        ''' Only stores the configuration. _currentState stays Nothing until RefreshState first
        ''' runs, so reading CurrentState before that returns Nothing.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " FIELDS "

        ''' <summary>
        ''' Shared with the rest of the screen. Its Fields, DataBinder and flags such as
        ''' IsInitialised, IsFilterButtonClicked and IsAbortAndClose are read or written by nearly
        ''' every handler in this class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only inside RefreshState, from GetState.
        ''' </summary>
        Private _currentState As State

#End Region

#Region " INTERNAL PROPERTIES "

        ''' <summary>
        ''' Returns the state from the last RefreshState call without recomputing it, so it can lag
        ''' any cache change made after that call.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " INTERNAL METHODS "

        ''' <summary>
        ''' A tab switch does no work here beyond asking the configuration to refresh. Filters,
        ''' caches and state are left as they are.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub


#End Region

#Region " PUBLIC METHODS "

        ''' <summary>
        ''' Builds the plain retail stock Excel report from the live filter controls and opens it.
        ''' The arguments are positional, so their order must match the report constructor. The
        ''' categorised export passes the same list in the same order, and the two should be changed
        ''' together.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try

                    ' The vintage and strength boxes are cast to nullable numbers, so an empty box
                    ' reaches the report as Nothing. The check boxes pass IsChecked.Value.
                    ' ProductID and SupplierID pass the stored keys, not the selector display
                    ' text.
                    Dim retailstocks = New Common.Reports.RetailStock.Excel.Report(.DBSearchTextFilterTextBox.Value, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductID, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .SearchRegionIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .ProductTagIDFilterComboBox.SelectedValue, .ProductVarietyIDFilterComboBox.SelectedValue, .ColourIDFilterComboBox.SelectedValue, CType(.VintageFilterTextBox.Value, Integer?), CType(.MinProductStrengthFilterTextBox.Value, Decimal?), CType(.MaxProductStrengthFilterTextBox.Value, Decimal?), .IsActiveFilterCheckBox.IsChecked.Value, .HasStockFilterCheckBox.IsChecked.Value)

                    ' The report reaches ReportHelper through its IReport interface, which is all
                    ' the helper needs to render it.
                    Dim Helper = New ReportHelper(CType(retailstocks, IReport))
                    Dim result As Boolean
                    ' OpenAsExcel signals failure by returning False rather than throwing. In that
                    ' case its ErrorMessage is shown and the method ends normally.
                    result = Helper.OpenAsExcel
                    If Not result Then
                        MessageBoxHelper.ShowOK(Helper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Movement_RetailStock\Movement_RetailStock.Details\BusinessLogic.vb", "ExportReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Return
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Movement_RetailStock\Movement_RetailStock.Details\BusinessLogic.vb", "ExportReportButton_Click")
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                    Return
                End Try

            End With
        End Sub


        ''' <summary>
        ''' Same flow as the plain export but builds the RetailStock_Categorised report. Its
        ''' argument list must stay identical in order and content to the plain export's, so both
        ''' files reflect the same filter.
        ''' </summary>
        Public Sub ExportCategorisedReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try

                    Dim retailstocks = New RetailStock_Categorised.Excel.Report(.DBSearchTextFilterTextBox.Value, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductID, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .SearchRegionIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .ProductTagIDFilterComboBox.SelectedValue, .ProductVarietyIDFilterComboBox.SelectedValue, .ColourIDFilterComboBox.SelectedValue, CType(.VintageFilterTextBox.Value, Integer?), CType(.MinProductStrengthFilterTextBox.Value, Decimal?), CType(.MaxProductStrengthFilterTextBox.Value, Decimal?), .IsActiveFilterCheckBox.IsChecked.Value, .HasStockFilterCheckBox.IsChecked.Value)
                    ' Wrapping, opening and failure reporting are the same as in the plain export,
                    ' including the False return path.
                    Dim Helper = New ReportHelper(CType(retailstocks, IReport))
                    Dim result As Boolean
                    result = Helper.OpenAsExcel
                    If Not result Then
                        MessageBoxHelper.ShowOK(Helper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    ' Logged under this method's own name so the two exports can be told apart in
                    ' the log.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Movement_RetailStock\Movement_RetailStock.Details\BusinessLogic.vb", "ExportCategorisedReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Return
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Movement_RetailStock\Movement_RetailStock.Details\BusinessLogic.vb", "ExportCategorisedReportButton_Click")
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                    Return
                End Try

            End With
        End Sub

#Region " KEYBOARD "

        ''' <summary>
        ''' Handles screen shortcuts. Every matched key returns at once, so at most one shortcut
        ''' acts per key press. F11 and Alt+C are swallowed here with no action.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Return
                    End If

                    ' VB evaluates = before And, so this reads as "Alt held and key is C". And
                    ' does not short-circuit, but both sides are plain Booleans, so the result is
                    ' the same.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Return
                    End If

                    ' F4 highlights whichever filter panel button applies. When the expanded
                    ' filter panel column has width 0 the panel counts as collapsed, so Expand is
                    ' highlighted; any other width highlights Collapse.
                    If e.KeyCode = Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then 'ie is collapsed
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Return
                    End If

                    ' Alt+F runs the filter only when the filter button's current permission is
                    ' Allow; any other permission makes the shortcut do nothing. The button is
                    ' selected before the click handler runs, so focus lands where a mouse click
                    ' would have put it.
                    If e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' The handler is reached through the configuration's BusinessLogic
                            ' with Nothing for sender and arguments. FilterButton_Click uses
                            ' neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Return
                    End If

                    ' Alt+L clears the filters under the same rule, checked against the clear
                    ' button's own permission.
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Return
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                ' This check runs even when nothing was thrown. An abort flag already set on the
                ' configuration therefore also opens the critical error screen from here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " GRID "

        ''' <summary>
        ''' Loads the plain grid on demand and initialises it once on first use. The data reload is
        ''' skipped only when the screen is initialised, the grid is not dirty and Grid_DATA is
        ''' valid. Before initialisation it always reloads.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .Grid.IsInitialised Then
                    .Grid.Initialise()
                End If

                ' All three conditions must hold to skip. For example, an initialised screen with
                ' a clean grid still reloads if Grid_DATA reports invalid.
                If _cfg.IsInitialised AndAlso Not .Grid.IsDirty AndAlso Grid_DATA.IsValid Then
                    Return
                End If

                ' The dependency permission becomes Allow only after a reload and is never touched
                ' on the early-return path.
                _cfg.DataBinder.Refresh_Grid()
                .Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End With
        End Sub

        ''' <summary>
        ''' Mirror of the grid tab handler for the categorised grid, using CategorisedGrid_DATA and
        ''' Refresh_CategorisedGrid. The two tabs decide independently whether to reload, so loading
        ''' one never reloads the other.
        ''' </summary>
        Public Sub RefreshGrids_CategorisedTab(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .CategorisedGrid.IsInitialised Then
                    .CategorisedGrid.Initialise()
                End If

                If _cfg.IsInitialised AndAlso Not .CategorisedGrid.IsDirty AndAlso CategorisedGrid_DATA.IsValid Then
                    Return
                End If

                _cfg.DataBinder.Refresh_CategorisedGrid()
                .CategorisedGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End With
        End Sub


        ''' <summary>
        ''' Dispatches a row button by its name string. Names not listed fall through and do
        ''' nothing. Every case first returns when the row's ProductID cell is Nothing, so a row
        ''' without a product opens no screen.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITPRODUCTBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' The edit case opens the product details screen. The ProductID cell is
                        ' converted with CType to Integer?, the same conversion every case below
                        ' uses.
                        App.MainForm.OpenScreen(GetType(Product.Details.Configuration), New Product.Details.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWSTOCK_TOTALBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' Stock totals, locations, product prices, pending sales order lines and
                        ' purchase order line analysis all open a List screen keyed only by
                        ' ProductID.
                        App.MainForm.OpenScreen(GetType(Stock_Total.List.Configuration), New Stock_Total.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWSTOCK_LOCATIONBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        App.MainForm.OpenScreen(GetType(Stock_Location.List.Configuration), New Stock_Location.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWSTOCK_MANAGEBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' The stock manage screen also receives a StockTypeID of 1, the same value
                        ' the movement screen gets below.
                        App.MainForm.OpenScreen(GetType(Stock_Manage.List.Configuration), New Stock_Manage.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?), .StockTypeID = 1}, False)

                    Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' The movement screen gets the most parameters: IsCurrent and IsOurStock
                        ' set True, StockTypeID 1, and the row's ProductTypeID. ProductTypeID is
                        ' not checked for Nothing; an empty cell reaches the screen as an empty
                        ' Integer?.
                        App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), New Stock_Movement.List.SpawnParameters With {.IsCurrent = True, .IsOurStock = True, .ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?), .ProductTypeID = CType(row(Fields.Grid_Columns.ProductTypeID), Integer?), .StockTypeID = 1}, False)

                    Case "GRID_VIEWPRODUCTPRICEBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        App.MainForm.OpenScreen(GetType(ProductPrice.List.Configuration), New ProductPrice.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWBONDEDSTOCKBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' Bonded stock opens with IsNonZeroStock set True alongside the product.
                        App.MainForm.OpenScreen(GetType(BondedStock.List.Configuration), New BondedStock.List.SpawnParameters With {.IsNonZeroStock = True, .ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWSALESORDERLINE_PENDINGBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        App.MainForm.OpenScreen(GetType(SalesOrderLine_Pending.List.Configuration), New SalesOrderLine_Pending.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                    Case "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        App.MainForm.OpenScreen(GetType(PurchaseOrderLine_Analysis.List.Configuration), New PurchaseOrderLine_Analysis.List.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)


                    Case "GRID_VIEWCLIENTPRICEBUTTON"
                        If row(Fields.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        ' Client price opens a Details screen rather than a List, still keyed only
                        ' by ProductID.
                        App.MainForm.OpenScreen(GetType(ClientPrice.Details.Configuration), New ClientPrice.Details.SpawnParameters With {.ProductID = CType(row(Fields.Grid_Columns.ProductID), Integer?)}, False)

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double click reuses the edit product button path, gated on the permissions of the
        ''' first drop-down menu item. It proceeds when that item is Allow. It also proceeds when
        ''' the item is Modal, not a data action, and its permissions are not themselves modal. For
        ''' example, Modal with IsDataAction False and IsModal False passes, but the same item with
        ''' IsDataAction True does not.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then

                    ' The ProductID check inside Grid_ButtonClick still applies, so double
                    ' clicking a row without a product does nothing.
                    Grid_ButtonClick(sender, "GRID_EDITPRODUCTBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region " FILTER PANEL "

#Region " BUTTONS "

        ''' <summary>
        ''' Clears both grid caches before refreshing, so neither tab can reuse data from the
        ''' previous filter. It then sets IsFilterButtonClicked True. Every change handler below
        ''' sets it back to False once the screen is initialised, so it stays True only until the
        ''' next filter edit.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                CategorisedGrid_DATA.CacheItem = Nothing

                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets the screen to its default filter. Caches are cleared, the spawn parameters are
        ''' replaced with a fresh SpawnParameters, and every filter is emptied or unchecked except
        ''' IsActive and HasStock, which default to checked.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                CategorisedGrid_DATA.CacheItem = Nothing

                ' Replacing the spawn parameters drops any values the screen was opened with, so
                ' they cannot be re-applied after a clear.
                _cfg.SpawnParameters = New SpawnParameters

                .DBSearchTextFilterTextBox.Value = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                ' ProductID and SupplierID hold the keys, while the selectors hold the displayed
                ' names. Each pair is cleared together to keep key and text in step.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .IsOrganicFilterCheckBox.IsChecked = False
                .IsBiodynamicFilterCheckBox.IsChecked = False
                .IsFineWineFilterCheckBox.IsChecked = False
                .IsSparklingFilterCheckBox.IsChecked = False
                .IsVegetarianFilterCheckBox.IsChecked = False
                .IsVeganFilterCheckBox.IsChecked = False
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .SearchRegionIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                .IsAgencyFilterCheckBox.IsChecked = False
                .IsVindiesFilterCheckBox.IsChecked = False
                .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
                .ProductTagIDFilterComboBox.SelectedValue = Nothing
                .ProductVarietyIDFilterComboBox.SelectedValue = Nothing
                .ColourIDFilterComboBox.SelectedValue = Nothing
                .VintageFilterTextBox.Value = Nothing
                .MinProductStrengthFilterTextBox.Value = Nothing
                .MaxProductStrengthFilterTextBox.Value = Nothing
                ' These two are the only filters whose cleared value is checked rather than
                ' unchecked.
                .IsActiveFilterCheckBox.IsChecked = True
                .HasStockFilterCheckBox.IsChecked = True


                ' Unlike the filter button, clearing sets IsFilterButtonClicked to False before
                ' Refresh, so a clear does not count as running the filter.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus forward from the first control of the
        ''' content panel. This assumes the panel found by CONTENT_PANEL is a TableLayoutPanel with
        ''' at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter, so keyboard entry can start
        ''' at once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the product selector as a dialog. It hands over the current type, category,
        ''' subcategory, producer, region, tag, colour, vintage and the six attribute flags, with
        ''' ProductID Nothing.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {.Main_ColourID = _cfg.Fields.ColourIDFilterComboBox.SelectedValue, .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked, .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProductTagID = _cfg.Fields.ProductTagIDFilterComboBox.SelectedValue, .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .Main_RegionID = _cfg.Fields.SearchRegionIDFilterComboBox.SelectedValue, .Main_Vintage = CType(_cfg.Fields.VintageFilterTextBox.Value, Integer?), .ProductID = Nothing})

                ' Cancel leaves the stored product untouched. Any other dialog result is treated
                ' as a selection.
                If result.Result = DialogResult.Cancel Then
                    Return
                End If

                ' The dialog's Fields are cast to Product.Selector.Fields. The key goes to
                ' ProductID and the full name to the selector text, as two separate writes.
                .ProductID = CType(result.Fields, Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(result.Fields, Product.Selector.Fields).ProductFullName
            End With
        End Sub

        ''' <summary>
        ''' Supplier selection follows the same cancel and copy steps but passes no filter context,
        ''' only SupplierID Nothing. The result supplies SupplierID and SupplierName.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})

                If result.Result = DialogResult.Cancel Then
                    Return
                End If

                .SupplierID = CType(result.Fields, Supplier.Selector.Fields).SupplierID
                .SupplierIDFilterSelector.Value = CType(result.Fields, Supplier.Selector.Fields).SupplierName
            End With
        End Sub

#End Region

#Region " CHANGES "

        ''' <summary>
        ''' Shared pattern of the change handlers. Recompute filter validity and set the filter
        ''' button's modal permission to Deny or Allow. Drop both grid caches. Once initialised,
        ''' reset IsFilterButtonClicked and hide the content panel so results from the old filter
        ''' are not shown. Then call RefreshState to gate the exports. Free-text search leaves the
        ''' chosen product alone.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Validity is re-read on every edit, so the filter button follows the latest
                    ' combination of values rather than only the edited one.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    ' Clearing both caches is what makes GetState see two empty caches, which is
                    ' the input RefreshState uses to gate the exports.
                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    ' Before IsInitialised is set, only the validity, cache and state steps run;
                    ' the content panel and the filter flag are left alone.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Changing the product type cascades. The category selection is reset and its list
        ''' reloaded for the new type. The chosen product is dropped, because the product selector
        ''' receives the type and a product picked under the old type may not fit.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    ' The category is reset before its list is rebuilt, so an old category can
                    ' never remain selected under a new type.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

                    ' When a type is chosen, categories are fetched through ProductCategory.Get
                    ' with the type as the second argument, and the combo is re-initialised from
                    ' the id and name fields. When the type is cleared, the category combo is
                    ' emptied and its dependency permission set to Modal.
                    If Not .ProductTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)

                        ' A failed lookup throws a ScreenDataException built from the cache item.
                        ' The catch below turns it into an abort and close.
                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                        End If

                        ' WFSV.IsSuppressEvents is raised only around Initialize and lowered
                        ' before the dependency permission is changed.
                        WFSV.IsSuppressEvents = True
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        WFSV.IsSuppressEvents = False
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
                    Else
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
                    End If

                    ' The product key, its selector text and the selector button's dependency
                    ' permission are reset together. The button is left at Allow so a new product
                    ' can be picked straight away.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same cascade one level down. A category change resets the subcategory and reloads its
        ''' list through ProductSubCategory.Get with the category as the first argument. With no
        ''' category chosen, the subcategory combo is cleared and set to Modal.
        ''' </summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

                    If Not .ProductCategoryIDFilterComboBox.SelectedValue Is Nothing Then
                        ' Unlike the category lookup, the parent id goes in the first argument
                        ' here and the second is Nothing.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)

                        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                        End If

                        WFSV.IsSuppressEvents = True
                        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                        WFSV.IsSuppressEvents = False
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
                    Else
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The subcategory is the bottom of the type, category and subcategory chain, so there is
        ''' no list to reload. It only drops the chosen product and the caches.
        ''' </summary>
        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs when the product selector text changes. It does not touch ProductID, so a product
        ''' chosen through the dialog keeps its key while the caches are dropped and the state is
        ''' refreshed.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Each attribute flag is passed to the product selector, so toggling one drops the chosen
        ''' product because an earlier pick may not satisfy the new flag. The remaining steps follow
        ''' the shared pattern.
        ''' </summary>
        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The biodynamic flag is also a product selector parameter, so it drops the product in the
        ''' same way as the organic flag.
        ''' </summary>
        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The fine wine flag behaves like the other attribute flags: product dropped, caches
        ''' cleared, state refreshed.
        ''' </summary>
        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The sparkling flag drops the chosen product, since the selector receives it as
        ''' Main_IsSparkling.
        ''' </summary>
        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The vegetarian flag drops the chosen product, since the selector receives it as
        ''' Main_IsVegetarian.
        ''' </summary>
        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The vegan flag drops the chosen product, since the selector receives it as Main_IsVegan.
        ''' </summary>
        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The producer is passed to the product selector, so changing it drops the chosen product.
        ''' No dependent list is reloaded.
        ''' </summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The region reaches the product selector as Main_RegionID, so a region change also drops
        ''' the chosen product.
        ''' </summary>
        Public Sub SearchRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub



        ''' <summary>
        ''' Supplier text changes never clear the product, because the supplier is not among the
        ''' product selector's parameters. The supplier key is not cleared here either.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' The tag is a product selector parameter, so changing it drops the chosen product.
        ''' </summary>
        Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The variety is not among the product selector's parameters, and this handler leaves the
        ''' chosen product alone.
        ''' </summary>
        Public Sub ProductVarietyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The colour reaches the product selector as Main_ColourID, so changing it drops the
        ''' chosen product.
        ''' </summary>
        Public Sub ColourIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The vintage is passed to the product selector, so edits drop the chosen product. This
        ''' runs on every text change, while the range check waits for the Leave handler.
        ''' </summary>
        Public Sub VintageFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Strength bounds are not product selector parameters, so the chosen product survives.
        ''' Range enforcement is left to the Leave handlers.
        ''' </summary>
        Public Sub MinProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the minimum strength box. The chosen product is kept.
        ''' </summary>
        Public Sub MaxProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The active flag keeps the chosen product and only drops caches and refreshes state.
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The has-stock flag keeps the chosen product and only drops caches and refreshes state.
        ''' </summary>
        Public Sub HasStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#Region " LEAVE "

        ''' <summary>
        ''' Runs when focus leaves the vintage box. A value outside MinValue to MaxValue shows a
        ''' message and clears the box. The two checks run in sequence, so once the first clears the
        ''' value the second sees Nothing and is skipped. For example, with limits of 1900 and 2100,
        ''' an entry of 1850 gives only the "less than" message.
        ''' </summary>
        Public Sub VintageFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields

                If Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                    ' The custom format of digit placeholders prints the limit with no decimals or
                    ' group separators, so 1900 shows as 1900.
                    MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue), False)
                    .VintageFilterTextBox.Value = Nothing
                End If

                If Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue), False)
                    .VintageFilterTextBox.Value = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same two-step range check for the minimum strength. It checks only the box's own limits,
        ''' not that the minimum stays at or below the maximum strength.
        ''' </summary>
        Public Sub MinProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields

                If Not .MinProductStrengthFilterTextBox.Value Is Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
                    ' The p2 format multiplies by 100 and shows two decimals with the culture's
                    ' percent sign, so a limit of 0.5 appears as 50.00 with a percent symbol.
                    MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue), False)
                    .MinProductStrengthFilterTextBox.Value = Nothing
                End If

                If Not .MinProductStrengthFilterTextBox.Value Is Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue), False)
                    .MinProductStrengthFilterTextBox.Value = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Mirror of the minimum strength check, against the maximum strength box's own MinValue
        ''' and MaxValue.
        ''' </summary>
        Public Sub MaxProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields

                If Not .MaxProductStrengthFilterTextBox.Value Is Nothing AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be less than {0:p2}", .MaxProductStrengthFilterTextBox.MinValue), False)
                    .MaxProductStrengthFilterTextBox.Value = Nothing
                End If

                If Not .MaxProductStrengthFilterTextBox.Value Is Nothing AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be greater than {0:p2}", .MaxProductStrengthFilterTextBox.MaxValue), False)
                    .MaxProductStrengthFilterTextBox.Value = Nothing
                End If

            End With
        End Sub

#End Region

#End Region

#End Region

#Region " STATE "

        ''' <summary>
        ''' Derives the state from a single flag that is True only when both grid caches are
        ''' Nothing. Every filter edit clears both, so the flag is True right after any edit. Once
        ''' either cache holds data again it is False.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                ' Despite its name, this local is just that Boolean; no grid row is read.
                Dim GridRow = (Grid_DATA.CacheItem Is Nothing) AndAlso (CategorisedGrid_DATA.CacheItem Is Nothing)


                Return New State(GridRow)

            End With
        End Function

        ''' <summary>
        ''' Rebuilds _currentState, then for each gated control resets its permissions, sets any
        ''' state-based Deny and applies. Errors are routed to abort and close like the change
        ''' handlers. Because the change handlers call this inside their own Try, an abort here can
        ''' also be picked up by the caller's Finally.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields


                    ' The state is computed before any permission is touched, so the checks below
                    ' all see the same snapshot.
                    _currentState = GetState()

                    ' Both tabs and both exports are reset before any new Deny is set, and applied
                    ' only after all of them are decided.
                    .GridTab.ControlPermissions.ResetState()
                    .CategorisedTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()
                    .ExportCategorisedReportButton.ControlPermissions.ResetState()


                    ' Both exports are gated by the same condition, so they are always enabled or
                    ' denied together by this step.
                    If _currentState.HasInvalidGrid Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                    End If

                    If _currentState.HasInvalidGrid Then
                        .ExportCategorisedReportButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                    End If

                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .ExportCategorisedReportButton.ControlPermissions.ApplyPermissionType()

                    ' The tabs are reset and applied with no state-based change of their own, so
                    ' their result depends only on their other permission settings.
                    .GridTab.ControlPermissions.ApplyPermissionType()
                    .CategorisedTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

    End Class

End Namespace
