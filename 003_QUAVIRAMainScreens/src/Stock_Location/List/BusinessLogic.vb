Option Explicit On

Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL

Namespace Stock_Location.List

    Partial Public Class BusinessLogic

#Region " Private fields "
        ' A pointer our internal functions will use to access this screens configuration data.
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' This is set only by RefreshState and is Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
#End Region

#Region " Properties "
        ''' <summary>
        ''' This is the state computed by the last RefreshState call. It is not recomputed on read.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' The screen configuration is kept for this object's lifetime. Every handler reaches
        ''' fields, data binding and screen actions through it.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            MyBase.New()
            _cfg = config
        End Sub
#End Region

#Region " Public methods "
        ''' <summary>
        ''' RefreshCurrentStock reports its own success or failure to the user, so its return value
        ''' is not needed here.
        ''' </summary>
        Public Sub RefreshCurrentStockButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                _cfg.BusinessLogic.RefreshCurrentStock()

            End With

        End Sub

        Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                Try

                    ' The report constructor takes its filters by position, so this order must
                    ' match its parameter list exactly. ProductID and SupplierID are the IDs set
                    ' by the selector dialogs, not the selector display text. Check boxes are
                    ' passed as plain Boolean values.
                    Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(
                        New QUAVIRA.Common.Reports.DepotStock.Excel.Report(
                            .DBSearchTextFilterTextBox.Value,
                            .LocationIDFilterComboBox.SelectedValue,
                            .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductTagIDFilterComboBox.SelectedValue,
                            .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value,
                            .ProductID, .ProducerIDFilterComboBox.SelectedValue, .RegionIDFilterComboBox.SelectedValue,
                            .SupplierID, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
                            .ProductVarietyIDFilterComboBox.SelectedValue, .ColourIDFilterComboBox.SelectedValue, .HasStockFilterCheckBox.IsChecked.Value, .IsActiveFilterCheckBox.IsChecked.Value))

                    ' OpenAsExcel reports failure through its return value and ErrorMessage rather
                    ' than by throwing. The user is shown the helper's message.
                    If Not reportHelper.OpenAsExcel() Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If

                Catch ex As QUAVIRA.Common.Structures.CacheItemException
                    ' A cache item failure is logged and its user-facing message shown. Unlike the
                    ' filter handlers, the screen is not aborted.
                    MainForm.LogCustomMethodException(ex)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Catch ex As Exception
                    ' Any other exception is logged and its message is shown. The screen
                    ' stays open.
                    MainForm.LogCustomMethodException(ex)
                    WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                End Try

            End With

        End Sub

        ''' <summary>
        ''' These are keyboard shortcuts for the filter panel. F11 and Alt+C return before any
        ''' shortcut is checked, so they never trigger one here.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    ' Checks we don't allow to be handled as shortcodes.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    ' Filter panel...
                    If e.KeyCode = Keys.F4 Then

                        ' F4 toggles the panel. A zero-width expanded filter panel column is taken
                        ' to mean the panel is collapsed, so it is expanded. Any other width
                        ' collapses it.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            ' Expand filter panel short code.
                            .Fields.FilterPanelExpandButton.Highlight()
                        Else

                            ' Collapse filter panel short code.
                            .Fields.FilterPanelCollapseButton.Highlight()

                        End If

                    ElseIf (e.Alt And e.KeyCode = Keys.F) Then

                        ' Filter button short code.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            ' The shortcut acts only when the button is enabled, so it cannot do
                            ' more than clicking the button would. Focus moves to the button
                            ' first. The click handler is then called directly with Nothing
                            ' arguments, which it never reads.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    ElseIf (e.Alt And e.KeyCode = Keys.L) Then

                        ' Clear button short code.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            ' Same rule as the filter shortcut: the shortcut acts only when the
                            ' clear button is enabled, and focus moves to the button before its
                            ' handler runs.
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch ex As Structures.ScreenDataException
                ' A screen data failure aborts the screen, passing on the exception's error type,
                ' parameter text and user message.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception aborts the screen with the fixed code 19 and the exception
                ' itself.
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

            ' Initialisation happens once and always before Refresh_Grid, so the data is never
            ' bound to an uninitialised grid.
            If Not _cfg.Fields.Grid.IsInitialised Then

                _cfg.Fields.Grid.Initialise()

            End If

            ' The grid is reloaded when any one condition holds: the screen is not yet
            ' initialised, the grid is dirty, or the cached grid data is not valid. Only after a
            ' reload is the grid's dependency permission set to Enabled.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

                ' Refresh grid data...
                _cfg.DataBinder.Refresh_Grid()

                ' Enable grid/command controls.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Every button acts only on a row with a ProductID; other rows are ignored. The location,
        ''' supplier and product type values are passed on as the row holds them and may be Nothing.
        ''' An unknown button name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' (*) Grid toolbar command short codes.
                    Case GRID_VIEWSTOCK_TOTALBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        App.MainForm.OpenScreen(
                            GetType(Screens.Stock_Total.List.Configuration),
                            New Screens.Stock_Total.List.SpawnParameters() With {
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID)
                            })

                    Case GRID_VIEWSTOCK_MANAGEBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        ' Stock management opens for this row's location and product, always on
                        ' the current stock type.
                        App.MainForm.OpenScreen(
                            GetType(Screens.Stock_Manage.List.Configuration),
                            New Screens.Stock_Manage.List.SpawnParameters() With {
                                .LocationID = row.Value(Fields.Grid_Columns.LocationID),
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID),
                                .StockTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid)
                            })

                    Case GRID_VIEWPRODUCTPRICEBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        App.MainForm.OpenScreen(
                            GetType(Screens.ProductPrice.List.Configuration),
                            New Screens.ProductPrice.List.SpawnParameters() With {
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID),
                                .StockTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid)
                            })

                    Case GRID_VIEWSUPPLIERPRICEBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        ' Supplier prices open for the row's product and for the row's supplier,
                        ' not the supplier filter.
                        App.MainForm.OpenScreen(
                            GetType(Screens.SupplierPrice.List.Configuration),
                            New Screens.SupplierPrice.List.SpawnParameters() With {
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID),
                                .StockTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid),
                                .SupplierID = row.Value(Fields.Grid_Columns.SupplierID)
                            })

                    Case GRID_EDITPRODUCTBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        App.MainForm.OpenScreen(
                            GetType(Screens.Product.Details.Configuration),
                            New Screens.Product.Details.SpawnParameters() With {
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID)
                            })

                    Case GRID_VIEWSTOCKTARGETBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        App.MainForm.OpenScreen(
                            GetType(Screens.StockTarget.List.Configuration),
                            New Screens.StockTarget.List.SpawnParameters() With {
                                .LocationID = row.Value(Fields.Grid_Columns.LocationID),
                                .ProductID = row.Value(Fields.Grid_Columns.ProductID)
                            })
                    Case GRID_VIEWSTOCK_MOVEMENTBUTTON

                        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

                        ' Movements open as current, own-stock movements for the row's location,
                        ' product and product type.
                        App.MainForm.OpenScreen(
                           GetType(Screens.Stock_Movement.List.Configuration),
                           New Screens.Stock_Movement.List.SpawnParameters() With {
                               .IsCurrent = True,
                               .IsOurStock = True,
                               .LocationID = row.Value(Fields.Grid_Columns.LocationID),
                               .ProductID = row.Value(Fields.Grid_Columns.ProductID),
                               .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID),
                               .StockTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid)
                           })

                End Select

            End With

        End Sub

        ''' <summary>
        ''' The cached grid data is cleared before Refresh, so the refresh cannot reuse results from
        ''' the previous filters.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Invalidate the grid tab data, so any dependent event code is not run during
                ' cascading filter control selection changes. resulting in unnecessary DB calls... 
                Grid_DATA.CacheItem = Nothing
                ' Every filter change resets this flag to False once the screen is initialised. It
                ' stays True only until the next filter edit.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' This restores every filter to its default and drops the spawn parameters, then refreshes
        ''' with the filter flag False. The cache is cleared first, so the many change events raised
        ''' by the resets below do not reload data one by one.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Invalidate the grid tab data, so any dependent event code is not run during
                ' cascading filter control selection changes. resulting in unnecessary DB calls... 
                Grid_DATA.CacheItem = Nothing

                ' Clear the spawn parameters...                
                _cfg.SpawnParameters = New SpawnParameters()

                ' Set filter control defaults.
                .DBSearchTextFilterTextBox.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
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

                ' ProductID and its selector text are a pair set together by the selector dialog.
                ' Both must be cleared so they stay in step.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .RegionIDFilterComboBox.SelectedValue = Nothing

                ' The same pairing applies to SupplierID and the supplier selector text.
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing

                .IsAgencyFilterCheckBox.IsChecked = False
                .IsVindiesFilterCheckBox.IsChecked = False
                .IsAgencyOrVindiesFilterCheckBox.IsChecked = False ' TL41-85
                .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False ' TL41-85

                .ProductVarietyIDFilterComboBox.SelectedValue = Nothing
                .ColourIDFilterComboBox.SelectedValue = Nothing

                ' The only filters checked by default are "has stock" and "is active". Every other
                ' flag defaults to unchecked.
                .HasStockFilterCheckBox.IsChecked = True
                .IsActiveFilterCheckBox.IsChecked = True

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' The filter panel collapses, then focus moves forward from the first control in the
        ''' content panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' This assumes the content panel is a TableLayoutPanel with at least one child
            ' control. Otherwise DirectCast or Controls(0) throws.
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' The filter panel expands, then focus goes to the first filter control.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

        Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' This is the selector - Required for all screens that use selectors.
                Dim result = App.MainForm.OpenDialog(
                    GetType(Screens.Product.Selector.Configuration),
                    New Screens.Product.Selector.SpawnParameters() With {
                        .Main_ColourID = _cfg.Fields.ColourIDFilterComboBox.SelectedValue,
                        .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
                        .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
                        .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
                        .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
                        .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
                        .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
                        .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                        .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
                        .Main_ProductTagID = _cfg.Fields.ProductTagIDFilterComboBox.SelectedValue,
                        .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                        .Main_ProductVarietyID = _cfg.Fields.ProductVarietyIDFilterComboBox.SelectedValue,
                        .Main_RegionID = _cfg.Fields.RegionIDFilterComboBox.SelectedValue,
                        .ProductID = Nothing})
                ' Any result other than Cancel is taken as a selection. On Cancel the current
                ' product and its text are left unchanged.
                If Not result.Result = DialogResult.Cancel Then
                    .ProductID = CType(result.Fields, Screens.Product.Selector.Fields).ProductID
                    .ProductIDFilterSelector.Value = CType(result.Fields, Screens.Product.Selector.Fields).ProductFullName
                End If

            End With

        End Sub

        ''' <summary>
        ''' The supplier selector opens with no supplier preselected and no other filters passed on.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' This is the selector - Required for all screens that use selectors.
                Dim result = App.MainForm.OpenDialog(
                    GetType(Screens.Supplier.Selector.Configuration),
                    New Screens.Supplier.Selector.SpawnParameters() With {
                        .SupplierID = Nothing
                    })

                ' As for products: any result other than Cancel sets both the supplier ID and its
                ' display name, and Cancel leaves them unchanged.
                If Not result.Result = DialogResult.Cancel Then
                    .SupplierID = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierID
                    .SupplierIDFilterSelector.Value = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierName
                End If

            End With

        End Sub

        ' DBSearchTextFilterTextBox_TextChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    ' Before the screen is initialised, these handlers only invalidate the grid
                    ' data and refresh state. The content panel is hidden and the filter-applied
                    ' flag is reset only once the screen is up, so setting the filter defaults
                    ' during load does not swap panels.
                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' LocationIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductTypeIDFilterComboBox_SelectedValueChanged - Dependencies
        '   ProductCategoryIDFilterComboBoxServerSearch.P.ProductTypeID

        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Clear dependent control's selected value...            
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

                    ' Initialise the dependent control's data source...
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

                        ' Categories are loaded for the chosen product type only. A failed load
                        ' throws ScreenDataException, which the Catch below turns into an abort of
                        ' the whole screen.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM =
                            Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(
                                productTypeID:=.ProductTypeIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                        End If

                        ' Delay the dependent control's events up until after Initialise has been called...
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        ' Events are suppressed only around Initialize, so loading the new list
                        ' does not run the category handler partway through. That handler runs on
                        ' the user's next selection, and the category value was already cleared
                        ' above.
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    Else

                        ' With no product type there is no category list to offer. The category
                        ' box is emptied and its dependency permission disabled until a type is
                        ' chosen again.
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Disabled

                    End If

                    ' The chosen product may no longer match the narrowed filters, so ProductID
                    ' and its display text are cleared together. The selector button is left
                    ' enabled so a new product can be picked.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductCategoryIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductSubCategoryIDFilterComboBoxServerSearch.P.ProductCategoryID
        '   ProductIDFilterSelectorServerSearch.ProductCategoryID

        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Clear dependent control's selected value...            
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

                    ' Initialise the dependent control's data source...
                    If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then

                        ' Subcategories are loaded for the chosen category only. A failed load
                        ' aborts the screen through the Catch below, as for categories.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM =
                            Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(productCategoryID:=.ProductCategoryIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                        End If

                        ' Delay the dependent control's events up until after Initialise has been called...
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    Else

                        ' With no category the subcategory box is emptied and its dependency
                        ' permission disabled. This mirrors the product type to category step
                        ' above.
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Disabled

                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductSubCategoryIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.ProductSubCategoryID

        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Subcategory is the last level of the cascade. It has no dependent combo box,
                    ' so only the product selection is reset.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductTagIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsOrganicFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsBiodynamicFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsFineWineFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsSparklingFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsVegetarianFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsVeganFilterCheckBox_ToggleStateChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductIDFilterSelector_TextChanged - Dependents

        Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProducerIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    ' Producer is not among the values passed to the product selector, so a
                    ' producer change keeps the chosen product.
                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' RegionIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub RegionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' SupplierIDFilterSelector_TextChanged - Dependents

        Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        ' A supplier change keeps the chosen product, because supplier is not
                        ' passed to the product selector.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ProductVarietyIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub ProductVarietyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' ColourIDFilterComboBox_SelectedValueChanged - Dependents
        '   ProductIDFilterSelectorServerSearch.DEFAULTPARAM

        Public Sub ColourIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' HasStockFilterCheckBox_ToggleStateChanged - Dependents

        Public Sub HasStockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    ' The stock and active flags are not passed to the product selector, so
                    ' changing them keeps the chosen product.
                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ' IsActiveFilterCheckBox_ToggleStateChanged - Dependents

        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'TL38-44 - removed validation from all filters
                    If _cfg.DataBinder.Filters_IsValid() OrElse 1 = 1 Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Invalidate the grid tab data, so it is refreshed when the grid tab is next activated...
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Auto-collapse the filter panel, to reveal the content (back)...                    
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Currently performing state update in the following ancestor procedures. 
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Non-public methods "

        ' Define this screen's state determination algorithm/criteria.
        Protected Function GetState() As State

            With _cfg.Fields

                ' HasNoGridData is True when no grid data has been loaded, or the loaded data is
                ' empty. Every filter change sets CacheItem to Nothing, so the state reads "no
                ' data" from a filter edit until the grid is reloaded.
                Return New State(
                    Grid_DATA.CacheItem Is Nothing OrElse
                        QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        ' Refresh this screen's state. The state determines readonly control's and command enabled permissions. 
        Public Sub RefreshState()

            ' Any failure here aborts the screen the same way the event handlers do. The Finally
            ' then passes an aborted screen to ScreenCriticalError.
            Try

                With _cfg.Fields

                    ' Obtain the current state.
                    _currentState = GetState()

                    ' Reset the state enabled/disabled control and command permissions.
                    .GridTab.ControlPermissions.ResetState()
                    ' Both permission sets are reset before the state-specific rule below is
                    ' applied. This way every call starts from the same baseline, whatever an
                    ' earlier state set.
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' Perform any screen specific refresh state code here...
                    If _currentState.HasNoGridData Then
                        ' This is needed to prevent the spreadsheet reports from slowing the system down.
                        .ExportReportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Apply any filter state enabled/disabled control permissions.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    ' Apply the combined control and command permissions, derived from the current state and dependency data.
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With


            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Attempt to recover from AbortAndClose.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' This runs the ledger rebuild procedure, then refreshes the screen whether or not the
        ''' rebuild succeeded. It returns True only when the procedure reports success. Failure is
        ''' reported to the user here, so callers need not show anything.
        ''' </summary>
        Friend Function RefreshCurrentStock() As Boolean

            With _cfg.Fields

                Dim openSucceeded As Boolean = True

                ' Create or update the current stock ledger...
                Dim procResult As Common.DAL.Framework.ProcResult =
                    Common.Helpers.RENNONOR.DataLayer.ProductLocation_Populate.Execute()
                ' On failure the success message below is skipped. The screen is still refreshed,
                ' to show whatever data the ledger now holds.
                If Not procResult.Success Then

                    openSucceeded = False

                    ' Handle proc result errors...
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    ' The user sees the procedure's error message on every failure. Only
                    ' non-validation failures are also logged above.
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)

                End If

                ' Refresh the grid tab UI...                                
                _cfg.Refresh()

                ' Notify the user.
                If openSucceeded Then WinForms.Helpers.MessageBoxHelper.ShowOK("Current stock and associated data has been refreshed")

                ' The result tells only whether the rebuild procedure succeeded. The screen
                ' refresh above is not part of it.
                Return openSucceeded

            End With

        End Function

#End Region

    End Class

End Namespace
