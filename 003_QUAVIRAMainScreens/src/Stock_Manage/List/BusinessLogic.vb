#Region " Imports "

Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.CurrentStock.Excel
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ProductPrice.List
Imports QUAVIRA.Main.Screens.Product.Details
Imports QUAVIRA.Main.Screens.Product.Selector
Imports QUAVIRA.Main.Screens.Stock_Add.Editor
Imports QUAVIRA.Main.Screens.Stock_Correction.Editor
Imports QUAVIRA.Main.Screens.Stock_Location.List
Imports QUAVIRA.Main.Screens.Stock_Movement.List
Imports QUAVIRA.Main.Screens.Stock_Move.Editor
Imports QUAVIRA.Main.Screens.Stock_Scrap.Editor
Imports QUAVIRA.Main.Screens.Stock_Total.List
Imports QUAVIRA.Main.Screens.StockTarget.List
Imports QUAVIRA.Main.Screens.Stock_Manage.List.FILTER_PANEL_DATA
Imports QUAVIRA.Main.Screens.Stock_Manage.List.Grid_DATA
Imports QUAVIRA.Main.Screens.SupplierPrice.List

#End Region ' Imports 

#Region " Base Code "

Namespace Stock_Manage.List

''' <summary>
''' Runs the stock-management list screen: it reacts to filter-panel edits, toolbar and grid-row
''' buttons, and keyboard shortcuts, always working through the screen configuration passed to the
''' constructor. Each filter edit follows one pattern: it re-checks whether the Filter button may be
''' used, drops the cached grid data, hides the content panel once the screen is initialised, and
''' calls RefreshState so the export button follows whether grid data exists. The Filter button, the
''' clear action and the editor dialogs instead ask the configuration to refresh, and
''' RefreshGrids_GridTab goes back to the database only when the cached grid data cannot be reused.
''' Cascading combo boxes (location to stock location, product type to category to subcategory) are
''' refilled from the data layer with events suppressed during the fill. Handler failures become an
''' abort-and-close request on the configuration, which a Finally block then reports as a critical
''' screen error.
''' </summary>
Public Class BusinessLogic

#Region " Private "

    ''' <summary>
    ''' Shared screen configuration that every handler uses to reach controls, the data binder,
    ''' refresh, focus helpers and the IsInitialised, IsFilterButtonClicked and abort flags; it is
    ''' set once and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region ' Private

#Region " Constructor "

    ''' <summary>
    ''' Only keeps the configuration; no control or data is touched here, so all work happens later
    ''' in the event handlers.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

#End Region ' Constructor

#Region " ScreenState "

    ''' <summary>
    ''' Snapshot produced by GetState; it is assigned only inside RefreshState, so a read before the
    ''' first RefreshState sees the field's default.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Returns the last snapshot without recomputing it; call RefreshState first if the grid cache
    ''' may have changed since.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State

        Get

            Return _currentState

        End Get

    End Property

#End Region ' ScreenState

#Region " Button Event Handlers "


    ''' <summary>
    ''' Opens the add-stock dialog seeded from the current filters, so the new stock defaults to the
    ''' selected location, stock location and product filter.
    ''' </summary>
    Public Sub ADDSTOCK_ADDBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            Dim screenResult As ScreenResult =
                App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Stock_Add.Editor.Configuration),
                                        New QUAVIRA.Main.Screens.Stock_Add.Editor.SpawnParameters With {.LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
                                                                  .ProductID = _cfg.Fields.ProductID,
                                                                  .StockLocationID = _cfg.Fields.StockLocationIDFilterComboBox.SelectedValue})


            ' Refreshes when the dialog was not cancelled, and also after a cancel that reports
            ' row-version validation, so a conflict detected in the dialog still reloads the list.
            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' A plain cancel returns focus to the first filter; a cancel with row-version
            ' validation does both the refresh above and this refocus.
            If screenResult.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With

    End Sub


    ''' <summary>
    ''' Hands off to RefreshCurrentStock through the configuration; its Boolean result is discarded
    ''' because that method already shows the outcome to the user.
    ''' </summary>
    Public Sub RefreshCurrentStockButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            _cfg.BusinessLogic.RefreshCurrentStock()
        End With

    End Sub


    ''' <summary>
    ''' Exports the stock report to Excel using exactly the filter values currently on screen,
    ''' whether or not they have been applied with the Filter button.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            Try
                ' The Report constructor takes its values by position: search text, location,
                ' stock location, product type, category, subcategory, tag, the six attribute
                ' flags, product, active flag, stock type and stock-item flag; reordering filters
                ' here changes what the report selects.
                Dim reportHelper As New ReportHelper(
                            New Report(CStr(.DBSearchTextFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue, .StockLocationIDFilterComboBox.SelectedValue,
                            .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue,
                            .ProductTagIDFilterComboBox.SelectedValue,
                            .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value,
                            .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value,
                            .ProductID, .IsActiveFilterCheckBox.IsChecked.Value, .StockTypeIDFilter, .IsStockItemFilter))

                ' A False result from OpenAsExcel means the helper produced no workbook, and its
                ' ErrorMessage is shown instead of raising an exception.
                If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                End If

            Catch oCachItemEx As CacheItemException
                ' Cache failures are logged under this method's name and show the exception's own
                ' user-facing message rather than the raw exception text.
                MainForm.LogCustomMethodException(oCachItemEx, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK(oCachItemEx.UserErrorMessage, False)
                Exit Sub

            Catch ex As Exception
                ' Any other failure is logged and shown with a fixed prefix plus the exception
                ' message; the screen stays open, unlike the abort path used by the filter
                ' handlers.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                Exit Sub

            End Try

        End With

    End Sub

#End Region ' Button Event Handlers

#Region " KeyHandler (s) "

    ''' <summary>
    ''' Handles screen-level shortcuts; any exception is turned into an abort-and-close request and
    ''' reported in the Finally block.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg

                ' F11 and Alt+C return at once, so this screen's logic takes no action for them.
                If e.KeyCode = Keys.F11 Then Exit Sub
                If (e.Alt And e.KeyCode = Keys.C) Then Exit Sub

                ' F4 only highlights a button and does not toggle the panel: when the expanded
                ' filter column has width 0 the panel is collapsed, so the expand button is
                ' highlighted, otherwise the collapse button is.
                If e.KeyCode = Keys.F4 Then
                    If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If


                ' Alt+F runs the same click logic as the Filter button, but only when that
                ' button's current permission is Full, so the shortcut cannot do what the button
                ' itself could not.
                If (e.Alt And e.KeyCode = Keys.F) Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        ' Selecting the button first moves focus off the filter control being
                        ' edited before the filter runs.
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                ' Alt+L mirrors the Clear button with the same permission check, then resets every
                ' filter through ClearFilterButton_Click.
                If (e.Alt And e.KeyCode = Keys.L) Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch sde As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are passed through unchanged to the abort request.
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            ' Any other exception is recorded under the generic Exception error type with the
            ' exception object attached.
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' The configuration flag is checked rather than a local, so any abort recorded on the
            ' configuration by the time the handler ends is reported as a critical error.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "KeyDown")
            End If

        End Try
    End Sub

#End Region ' KeyHandler (s)

#Region " Grids "

    ''' <summary>
    ''' Called when the grid tab needs data; the grid is initialised lazily on the first call only.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        ' The database is skipped only when all three hold: the screen is initialised, the grid is
        ' not dirty and Grid_DATA reports itself valid; if any fails the grid is reloaded.
        If (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) AndAlso Grid_DATA.IsValid Then
            'Grid will already have the correct data - don't go back to the database.
        Else 'Load the Grid
            ' After a reload the grid's dependency permission is raised to Full, so grid
            ' interaction is enabled only once data has been bound through this path.
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
        End If
    End Sub

    ''' <summary>
    ''' Dispatches grid-row button clicks by the button's name string, so a name must match a case
    ''' exactly; an unmatched name falls through the Select Case and does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                ' Each case first requires a ProductID on the row; a row without one exits without
                ' opening anything.
                Case "GRID_VIEWSTOCK_TOTALBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Viewer buttons open separate screens through OpenScreen and use no result,
                    ' so nothing on this screen is refreshed afterwards.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Total.List.Configuration), New QUAVIRA.Main.Screens.Stock_Total.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)

                Case "GRID_VIEWSTOCK_LOCATIONBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Stock-location view is scoped to the row's location as well as its product.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Location.List.Configuration), New QUAVIRA.Main.Screens.Stock_Location.List.SpawnParameters With {.LocationID = row.Value(Fields.Grid_Columns.LocationID), .ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)

                Case "GRID_VIEWPRODUCTPRICEBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Price views pass the row's stock type with the product, so prices open for
                    ' that stock type of the product.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ProductPrice.List.Configuration), New QUAVIRA.Main.Screens.ProductPrice.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .StockTypeID = row.Value(Fields.Grid_Columns.StockTypeID)}, False)

                Case "GRID_VIEWSUPPLIERPRICEBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Supplier prices are scoped the same way as product prices, by product and
                    ' stock type.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SupplierPrice.List.Configuration), New QUAVIRA.Main.Screens.SupplierPrice.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .StockTypeID = row.Value(Fields.Grid_Columns.StockTypeID)}, False)

                Case "GRID_EDITPRODUCTBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Opens the product details screen for the row's product only.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Product.Details.Configuration), New QUAVIRA.Main.Screens.Product.Details.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)

                Case "GRID_VIEWSTOCKTARGETBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Stock targets are opened for the row's location and product, matching the
                    ' stock-location view.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.StockTarget.List.Configuration), New QUAVIRA.Main.Screens.StockTarget.List.SpawnParameters With {.LocationID = row.Value(Fields.Grid_Columns.LocationID), .ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)

                Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' The movement list opens with IsCurrent and IsOurStock set True and with
                    ' every identifying column of the row, so it starts narrowed to this exact
                    ' stock line.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Movement.List.Configuration), New QUAVIRA.Main.Screens.Stock_Movement.List.SpawnParameters With {.IsCurrent = True,
                                                                                                                                                                       .IsOurStock = True,
                                                                                                                                                                       .LocationID = row.Value(Fields.Grid_Columns.LocationID),
                                                                                                                                                                       .ProductID = row.Value(Fields.Grid_Columns.ProductID),
                                                                                                                                                                       .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID),
                                                                                                                                                                       .StockLocationID = row.Value(Fields.Grid_Columns.StockLocationID),
                                                                                                                                                                       .StockTypeID = row.Value(Fields.Grid_Columns.StockTypeID)}, False)

                ' Move, scrap and correction dialogs are keyed by the row's CurrentStockID, while
                ' the guard above checks ProductID.
                Case "GRID_EDITSTOCK_MOVEBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Each Case body is its own scope in Visual Basic, so declaring result again
                    ' in the next case does not clash.
                    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Stock_Move.Editor.Configuration), New QUAVIRA.Main.Screens.Stock_Move.Editor.SpawnParameters With {.CurrentStockID = row.Value(Fields.Grid_Columns.CurrentStockID)})
                    ' Same refresh rule as the add dialog: refresh unless the user cancelled
                    ' without a row-version validation.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                Case "GRID_EDITSTOCK_SCRAPBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Scrap dialog receives the same CurrentStockID key as the move dialog.
                    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Stock_Scrap.Editor.Configuration), New QUAVIRA.Main.Screens.Stock_Scrap.Editor.SpawnParameters With {.CurrentStockID = row.Value(Fields.Grid_Columns.CurrentStockID)})
                    ' A refresh here reloads the list so quantity changes from the dialog appear.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If


                Case "GRID_EDITSTOCK_CORRECTIONBUTTON"
                    If (row.Value(Fields.Grid_Columns.ProductID)) Is Nothing Then Exit Sub
                    ' Correction dialog uses the same key and refresh rule as move and scrap.
                    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Stock_Correction.Editor.Configuration), New QUAVIRA.Main.Screens.Stock_Correction.Editor.SpawnParameters With {.CurrentStockID = row.Value(Fields.Grid_Columns.CurrentStockID)})
                    ' Refresh only on a completed dialog or a row-version validation result.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

            End Select

        End With

    End Sub

#End Region ' Grids

#Region " Filter Panel "

    ''' <summary>
    ''' Applies the current filters: the cache is dropped first so the following refresh cannot
    ''' reuse old results.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' Set before Refresh so the refresh sees that the user explicitly asked for data.
            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Resets every filter to the screen defaults and reloads.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            ' Old results are discarded before any filter value changes.
            Grid_DATA.CacheItem = Nothing

            ' A fresh SpawnParameters replaces the one the screen was opened with, so values
            ' passed in at opening are not reapplied by later refreshes.
            _cfg.SpawnParameters = New SpawnParameters

            ' Reset these so they do not carry forward several searches
            .DBSearchTextFilterTextBox.Value = Nothing

            ' These assignments are not wrapped in event suppression, so any change events they
            ' raise run the filter handlers below while clearing.
            .LocationIDFilterComboBox.SelectedValue = Nothing
            .StockLocationIDFilterComboBox.SelectedValue = Nothing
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
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing
            ' The defaults are not all blank: the active filter is ticked, the stock-type filter
            ' is set to 1 and the stock-item filter to True.
            .IsActiveFilterCheckBox.IsChecked = True
            .StockTypeIDFilter = 1
            .IsStockItemFilter = True

            ' Cleared before Refresh so the reload runs as a non-filter refresh, unlike
            ' FilterButton_Click which sets it True.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With


    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus into the content area so the keyboard does not
    ''' stay on hidden filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' The content panel is looked up by its layout id and must contain at least one control,
        ' since its first child is the starting point for the focus move.
        Dim TLP As TableLayoutPanel = _cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        _cfg.SelectNextControl(TLP.Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter so the user can type straight
    ''' away.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Opens the product selector pre-filtered by the current attribute checkboxes and type,
    ''' category, subcategory and tag combos, with no product preselected.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            Dim screenResult As ScreenResult =
                App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration),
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
                                                                                                   .ProductID = Nothing})

            ' On any result other than Cancel, the selector's fields supply the ID used for
            ' filtering and the full name shown in the selector box; Cancel keeps the current
            ' product filter.
            If screenResult.Result <> DialogResult.Cancel Then
                .ProductID = CType(screenResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(screenResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName

            End If
        End With

    End Sub

    ''' <summary>
    ''' Search text changed: the results shown no longer match the filters, so they are invalidated.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                ' The Filter button is shown only while the data binder reports the filters valid
                ' and is made invisible otherwise.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' Dropping the cache also means the next GetState reports the grid empty.
                Grid_DATA.CacheItem = Nothing

                ' Only after initialisation are the clicked flag reset and the content panel
                ' hidden, so populating filters while the screen loads does not hide content.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' With the cache now Nothing, GetState yields IsEmpty True, so RefreshState hides
                ' the export button until new data is loaded.
                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Location changed: the dependent stock-location list is rebuilt for the new location.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' The previous stock-location choice belongs to the old location, so it is cleared
                ' before the list is rebuilt.
                .StockLocationIDFilterComboBox.SelectedValue = Nothing

                ' When a location is selected, its stock locations are fetched with the location
                ' ID as the second lookup argument.
                If .LocationIDFilterComboBox.SelectedValue.HasValue Then
                    StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDFilterComboBox.SelectedValue)
                    ' A failed lookup throws a ScreenDataException, which the Catch below turns
                    ' into an abort of the screen.
                    If Not StockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(StockLocationID_CACHEITEM, False, False)
                    ' Events are suppressed while the combo is filled so filling it does not run
                    ' the stock-location change handler, and re-enabled right after.
                    WFSV.IsSuppressEvents = True
                    .StockLocationIDFilterComboBox.Initialize(StockLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                    WFSV.IsSuppressEvents = False

                    ' The stock-location combo is editable only when a location is selected; with
                    ' no location it is emptied and made read-only.
                    .StockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Else

                    .StockLocationIDFilterComboBox.Clear()
                    .StockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                ' The usual invalidation steps follow for the grid cache, clicked flag and content
                ' panel.
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Recomputes state so the export button hides along with the dropped cache.
                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Stock-location changes have no dependent lists and leave the product filter alone; only the
    ''' grid results are invalidated.
    ''' </summary>
    Public Sub StockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                ' Filter-button visibility follows the data binder's validity check, as in every
                ' filter handler.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' The cached results are discarded because the stock-location filter changed.
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "StockLocationIDFilterComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Product type changed: the category list is rebuilt for the type and the product filter is
    ''' reset.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' The old category choice belongs to the previous type, so it is cleared first.
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

                If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                    ' Categories are looked up with the type ID as the second argument; a failed
                    ' lookup aborts the screen through the Catch below.
                    ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(ProductCategoryID_CACHEITEM, False, False)
                    ' Events are suppressed during the fill so loading categories does not run the
                    ' category change handler.
                    WFSV.IsSuppressEvents = True
                    .ProductCategoryIDFilterComboBox.Initialize(ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    WFSV.IsSuppressEvents = False

                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Else

                    ' With no type selected the category combo is emptied and made read-only.
                    .ProductCategoryIDFilterComboBox.Clear()
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                ' The chosen product is cleared and the selector button re-enabled, so the product
                ' filter is picked again under the new criteria.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Category changed: the subcategory list is rebuilt and the product filter is reset.
    ''' </summary>
    Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' The previous subcategory choice belongs to the old category and is cleared
                ' first.
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

                If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                    ' Subcategories are looked up with the category ID as the first argument,
                    ' unlike the category and stock-location lookups that pass it second.
                    ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(ProductSubCategoryID_CACHEITEM, False, False)
                    ' Suppression keeps the subcategory handler from running while the combo is
                    ' filled.
                    WFSV.IsSuppressEvents = True
                    .ProductSubCategoryIDFilterComboBox.Initialize(ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    WFSV.IsSuppressEvents = False

                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Else

                    ' Without a category the subcategory combo is emptied and made read-only.
                    .ProductSubCategoryIDFilterComboBox.Clear()
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                ' Product filter is cleared because the category narrows which products are
                ' eligible.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ProductCategoryIDFilterComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Subcategory changed: it has no dependent list, but it still clears the product filter and
    ''' invalidates results.
    ''' </summary>
    Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' The product ID and its displayed name are cleared together so the filter value
                ' and the text stay consistent.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ProductSubCategoryIDFilterComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Tag changed: handled like subcategory, clearing the product filter and invalidating results.
    ''' </summary>
    Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' Re-enables the product selector button after clearing the chosen product.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ProductTagIDFilterComboBox_SelectedValueChanged")
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Organic flag toggled: each attribute checkbox follows this pattern because the flags also
    ''' pre-filter the product selector.
    ''' </summary>
    Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' The chosen product is cleared because it was picked under the previous attribute
                ' flags.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsOrganicFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Biodynamic flag toggled: same pattern as the organic flag.
    ''' </summary>
    Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' Clears the product chosen under the old flag value.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsBiodynamicFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Fine-wine flag toggled: same pattern as the other attribute flags.
    ''' </summary>
    Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' The product filter is reset whenever an attribute flag changes.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsFineWineFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Sparkling flag toggled: same pattern as the other attribute flags.
    ''' </summary>
    Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' Product choice is dropped because the product selector's pre-filter has changed.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsSparklingFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Vegetarian flag toggled: same pattern as the other attribute flags.
    ''' </summary>
    Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' Clears the product filter and re-enables its selector button.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsVegetarianFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Vegan flag toggled: same pattern as the other attribute flags.
    ''' </summary>
    Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If


                ' Product choice is reset because it was picked under the previous vegan setting.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsVeganFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Product selector text changed: results are invalidated, but the product ID is not cleared
    ''' here, unlike in the attribute and category handlers.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' Invalidates cached results so the grid is not reused for the new product filter.
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "ProductIDFilterSelector_TextChanged")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Active flag toggled: it does not narrow the product selector, so the chosen product is kept
    ''' and only results are invalidated.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields


                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

                ' Drops cached results so the export button hides after RefreshState.
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            End If

        End Try
    End Sub

#End Region ' Filter Panel

#Region " State "

    ''' <summary>
    ''' The grid counts as empty when no cache item exists or its data is empty according to
    ''' IsEmpty; any filter edit therefore makes the state empty until the grid is reloaded.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State(IsEmpty:=(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data)))

        End With

    End Function

    ''' <summary>
    ''' Rebuilds the state snapshot and reapplies permissions to the grid tab and export button.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()

                ' Reset clears any state rule left from the previous call; without it an earlier
                ' Invisible on the export button would persist after data returned.
                .GridTab.ControlPermissions.ResetState()

                .ExportReportButton.ControlPermissions.ResetState()

                ' Example: after a filter edit the cache is Nothing, the state reports no grid
                ' data, and the export button becomes invisible; after a reload with rows it stays
                ' visible.
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                End If

                ' Apply must come after the state rule is set, otherwise the new rule has no
                ' effect on the control.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                ' The grid tab gets no state-specific rule, only a reset and reapply of its other
                ' permission layers.
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "RefreshState")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Runs the data-layer populate procedure for current stock, then refreshes the screen and
    ''' reports the outcome; returns True only when the procedure succeeded.
    ''' </summary>
    Friend Function RefreshCurrentStock() As Boolean

        With _cfg.Fields

            Dim procResult As ProcResult
            Dim success As Boolean = True

            ' Passing Nothing runs the procedure without a specific scope argument.
            procResult = RENNONOR.DataLayer.ProductLocation_Populate.Execute(Nothing)

            If Not procResult.Success Then

                success = False

                ' Validation failures are shown to the user but not logged; other failures are
                ' logged as well.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Manage\Stock_Manage.List\BusinessLogic.vb", "RefreshCurrentStock")

                ' The procedure's user message is shown for both validation and non-validation
                ' failures.
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)

            End If

            ' The screen refreshes even after a failure, so the grid always reflects whatever the
            ' procedure left behind.
            _cfg.Refresh()

            ' The confirmation message appears only on success, after the refresh has finished.
            If success Then
                MessageBoxHelper.ShowOK("Current stock and associated data has been refreshed", False)
            End If

            Return success

        End With

    End Function

#End Region ' State

End Class

End Namespace

#End Region ' Base Code
