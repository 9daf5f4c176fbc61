' Drives the bonded stock list screen: it reacts to filter edits, keyboard shortcuts, grid row
' buttons and the Excel export, and works on the controls exposed by the Configuration passed to
' the constructor. Every value-changed handler follows one path: re-check Filters_IsValid to
' enable or disable the Filter button, drop Grid_DATA.CacheItem, hide the content panel once the
' screen is initialised, then call RefreshState, which disables Export while no grid data is
' cached. The Filter and Clear buttons call _cfg.Refresh, and RefreshGrids_GridTab reloads through
' the DataBinder unless the screen is initialised, the grid is not dirty and Grid_DATA is valid.
' The Purchase Order No box is a super filter: its first non-empty value backs up the other
' filters into the lock fields, then blanks and locks them, and emptying the box writes them back
' and unlocks them. A handler that fails sets the abort flag through SetAbortAndClose, and its
' Finally block then calls ScreenCriticalError.
Option Explicit On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.Reporting.Helpers

Namespace BondedStock.List

    ''' <summary>
    ''' One instance serves one screen Configuration. KeyDown reaches the Filter and Clear handlers
    ''' through _cfg.BusinessLogic rather than through Me, so the config must hold this same
    ''' instance for the shortcut and the button to share the super-filter state kept in the fields
    ''' below.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor and never replaced. Every handler reaches its controls
        ''' through _cfg.Fields, its data through _cfg.DataBinder, and error handling through
        ''' SetAbortAndClose and IsAbortAndClose.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced on every RefreshState call with a fresh State built by GetState. It stays
        ''' Nothing until RefreshState first runs, so CurrentState returns Nothing before then.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Becomes True on the first non-empty Purchase Order No value and False again when that
        ''' box is emptied or ResetSuperFilterValues runs. It guards the backup: typing "12" raises
        ''' two TextChanged calls. The first saves the user's filters and blanks them. The second
        ''' sees True and skips the backup, so the saved values are not overwritten by the blanks.
        ''' </summary>
        Private _isPurchaseOrderNoSuperFilterActive As Boolean

        'Main Filter Lock or backup fields: used to preserve state of filter values when SuperFilter (Used for FollowUp-ing Specified records) is activated
        'This approach is preferred over calling a Filter of "Clear" as it preserves values to original state (otherwise user perception could be they are "just" removed)
        '   Note: Some values may appear to be retained, but need to also be run through the Clear Data path (not for this screen)
        Private _DBSearchTextLockValue As String
        ''' <summary>
        ''' The nullable IDs hold Nothing when the matching combo or selector had no selection.
        ''' These fields are written only by the backup branch of
        ''' PurchaseOrderNoFilterTextBox_TextChanged, read only by its restore branch, and reset by
        ''' ResetSuperFilterValues.
        ''' </summary>
        Private _LocationIDLockValue As Integer?
        Private _ProductIDLockValue As Integer?
        Private _ProductTypeIDLockValue As Integer?
        Private _ProductCategoryIDLockValue As Integer?
        Private _ProductSubCategoryIDLockValue As Integer?
        ''' <summary>
        ''' The checkbox backups are plain Booleans and start as False. A restore after
        ''' ResetSuperFilterValues therefore unticks every one of these boxes, including
        ''' IsNonZeroStock.
        ''' </summary>
        Private _IsOrganicLockValue As Boolean
        Private _IsBiodynamicLockValue As Boolean
        Private _IsFineWineLockValue As Boolean
        Private _IsSparklingLockValue As Boolean
        Private _IsVegetarianLockValue As Boolean
        Private _IsVeganLockValue As Boolean
        Private _ProducerIDLockValue As Integer?
        Private _FilterRegionIDLockValue As Integer?
        Private _ColourIDLockValue As Integer?
        Private _SupplierIDLockValue As Integer?
        Private _IsAgencyLockValue As Boolean
        Private _IsVindiesLockValue As Boolean
        Private _IsAgencyOrVindiesLockValue As Boolean
        Private _IsNotAgencyAndNotVindiesLockValue As Boolean
        Private _FilterVarietyIDLockValue As Integer?
        ''' <summary>
        ''' Holds the Vintage text box value as it was when the super filter was switched on.
        ''' Nothing means the box was empty.
        ''' </summary>
        Private _VintageLockValue As Integer?
        Private _IsNonZeroStockLockValue As Boolean

        ''' <summary>
        ''' Exposes the State computed by the latest RefreshState. Callers outside the class see a
        ''' snapshot, not a live value.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration. No control is touched here, so this object can be created
        ''' before the Fields are ready.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the Excel report straight from the current filter controls, not from the data
        ''' already loaded in the grid. Product and supplier are passed as the IDs held on Fields,
        ''' not as the selector display text.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The constructor arguments are positional, so their order has to match the
                    ' Report constructor exactly. Adding or moving a filter means changing both
                    ' places. Purchase Order No is passed here even when the super filter has
                    ' blanked the other filters.
                    Dim report = New QUAVIRA.Common.Reports.BondedStock.Excel.Report(.DBSearchTextFilterTextBox.Value, .LocationIDFilterComboBox.SelectedValue, .ProductID, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .FilterRegionIDFilterComboBox.SelectedValue, .ColourIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .FilterVarietyIDFilterComboBox.SelectedValue, .VintageFilterTextBox.Value, .PurchaseOrderNoFilterTextBox.Value, .IsNonZeroStockFilterCheckBox.IsChecked.Value)
                    Dim reportHelper As New ReportHelper(report)
                    ' A False return from OpenAsExcel is a handled failure. The helper's
                    ' ErrorMessage is shown and nothing is logged, unlike the exception paths
                    ' below.
                    If Not reportHelper.OpenAsExcel() Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                Catch oExcept As QUAVIRA.Common.Structures.CacheItemException
                    ' A CacheItemException carries its own user-facing text, so that text is shown
                    ' as it is. Any other exception gets a generic prefix plus the raw message.
                    ' Both are logged, and neither goes through SetAbortAndClose, so a failed
                    ' export leaves the screen open.
                    MainForm.LogCustomMethodException(oExcept)
                    MessageBoxHelper.ShowOK(oExcept.UserErrorMessage)
                    Exit Sub
                Catch oException As Exception
                    MainForm.LogCustomMethodException(oException)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & oException.Message)
                    Exit Sub
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Unlike the value handlers, a failure here closes the screen through the abort path in
        ''' the Finally block.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then Exit Sub
                    ' Relational operators bind tighter than And in VB, so this reads as e.Alt And
                    ' (e.KeyCode = Keys.C), a logical And of two Booleans. Alt+C, like F11,
                    ' returns before any shortcut below is checked.
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    'Toggle Filter Panel display with F4 Function Key
                    If e.KeyCode = Keys.F4 Then
                        ' A width of 0 on the expanded-filter-panel column is taken to mean the
                        ' panel is collapsed. In that case Highlight is called on the expand
                        ' button, otherwise on the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        'Following code to enable Keyboard access to any Enabled Filter Button
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut acts only while the Filter button's effective permission is
                        ' Enabled. Filters that fail Filters_IsValid disable that button, so Alt+F
                        ' cannot run a filter the mouse could not.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        Else
                            Exit Sub
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Same guard for Alt+L: the Clear handler runs only while the Clear button
                        ' is Enabled. The button is selected first so focus matches a mouse click.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        Else
                            Exit Sub
                        End If
                    End If
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its error type, parameter text and user message to
                ' the abort. Any other exception is recorded as ErrorType.Unknown. Either way only
                ' the abort flag is set here, and the Finally block acts on it.
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                ' Finally runs whether or not an exception was caught, so ScreenCriticalError is
                ' called whenever _cfg is flagged to abort when this handler ends.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Called when the grid tab needs data. The grid is initialised lazily on first use, before
        ''' any reload is attempted.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            ' The cached data is reused only when all three hold: the screen is initialised, the
            ' grid is not dirty and Grid_DATA.IsValid. If any one fails, for example during screen
            ' setup, the grid is reloaded.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty Then
                If Grid_DATA.IsValid Then Exit Sub
            End If
            ' No Try block here. If Refresh_Grid throws, the grid's dependency permission below is
            ' not switched to Enabled.
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End Sub

        ''' <summary>
        ''' Dispatches on the button name string, so each Case must match the grid column's button
        ''' name exactly. An unknown name falls through and does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_VIEWCLIENTSTOCKBUTTON"
                        ' Every case first requires a PurchaseOrderLineID in the row, including
                        ' the product and purchase order buttons that never read it. A row without
                        ' a line ID ignores all these buttons.
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        ' The client stock list opens with IsNonZeroStock False and only this
                        ' row's ProductID, so that screen's own non-zero-stock filter starts off.
                        App.MainForm.OpenScreen(GetType(Screens.ClientStock.List.Configuration), New Screens.ClientStock.List.SpawnParameters With {.IsNonZeroStock = False, .ProductID = row.Value(Fields.Grid_Columns.ProductID)})
                    Case "GRID_EDITBONDEDSTOCKBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Screens.BondedStock.Details.Configuration), New Screens.BondedStock.Details.SpawnParameters With {.PurchaseOrderLineID = row.Value(Fields.Grid_Columns.PurchaseOrderLineID)})
                    Case "GRID_EDITBONDEDSTOCK_DUTYONLYBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Screens.BondedStock_DutyOnly.Details.Configuration), New Screens.BondedStock_DutyOnly.Details.SpawnParameters With {.PurchaseOrderLineID = row.Value(Fields.Grid_Columns.PurchaseOrderLineID)})
                    Case "GRID_VIEWPRODUCTPRICEBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Screens.ProductPrice.List.Configuration), New Screens.ProductPrice.List.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .StockTypeID = 3})
                    Case "GRID_EDITPRODUCTPRICEBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        ' The price editor opens as a modal dialog, not a screen, so this handler
                        ' waits for its result before deciding whether to refresh.
                        Dim gridResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ProductPrice.Editor.Configuration), New Screens.ProductPrice.Editor.SpawnParameters With {.ClientTypeID = 1, .ProductID = row.Value(Fields.Grid_Columns.ProductID), .ProductPriceID = row.Value(Fields.Grid_Columns.ProductPriceID), .StockTypeID = 3})
                        ' Refreshes when the dialog was not cancelled, or when it was cancelled
                        ' but reports row-version validation. For example: OK refreshes. Cancel
                        ' with HasRowVersionValidation False does not refresh. Cancel with it True
                        ' still refreshes.
                        If gridResult.Result <> Windows.Forms.DialogResult.Cancel OrElse gridResult.HasRowVersionValidation Then _cfg.Refresh()
                    Case "GRID_EDITPRODUCTBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)})
                    Case "GRID_EDITPURCHASEORDERBUTTON"
                        If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        ' This button opens the whole purchase order, so it passes the row's
                        ' PurchaseOrderID. The line ID is only used by the guard above.
                        App.MainForm.OpenScreen(GetType(Screens.PurchaseOrder.Details.Configuration), New Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = row.Value(Fields.Grid_Columns.PurchaseOrderID)})
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Dropping the cache means the next grid refresh cannot reuse the previous result.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Set before _cfg.Refresh so the refresh sees that the user asked for a filter.
                ' The change handlers reset it to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets the screen to its empty filter state. The order matters: the cache is dropped,
        ''' the spawn parameters are replaced with new defaults, and the super filter is reset, all
        ''' before any control value is cleared.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters discards whatever values the screen was opened with, so
                ' a later refresh cannot bring them back.
                _cfg.SpawnParameters = New Screens.BondedStock.List.SpawnParameters
                ' Runs before the Purchase Order No box is cleared. If clearing that box runs the
                ' super-filter restore, it reads the just-blanked backups rather than the user's
                ' earlier filters.
                ResetSuperFilterValues()
                .DBSearchTextFilterTextBox.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .IsOrganicFilterCheckBox.IsChecked = False
                .IsBiodynamicFilterCheckBox.IsChecked = False
                .IsFineWineFilterCheckBox.IsChecked = False
                .IsSparklingFilterCheckBox.IsChecked = False
                .IsVegetarianFilterCheckBox.IsChecked = False
                .IsVeganFilterCheckBox.IsChecked = False
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .FilterRegionIDFilterComboBox.SelectedValue = Nothing
                .ColourIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                .IsAgencyFilterCheckBox.IsChecked = False
                .IsVindiesFilterCheckBox.IsChecked = False
                .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
                .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
                .VintageFilterTextBox.Value = Nothing
                .PurchaseOrderNoFilterTextBox.Value = Nothing
                ' IsNonZeroStock is the one checkbox Clear turns on. The super filter's blanking
                ' sets it off instead.
                .IsNonZeroStockFilterCheckBox.IsChecked = True
                ' A clear does not count as a filter click, so the refresh runs with
                ' IsFilterButtonClicked False.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing the panel, focus moves into the content area. SelectNextControl starts
        ''' from the content panel's first child and moves forward.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' The cast to TableLayoutPanel and the Controls(0) index require the panel found under
            ' CONTENT_PANEL to be a TableLayoutPanel with at least one child. Otherwise the cast
            ' or the index throws.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expanding the panel also puts focus on the first filter, so the keyboard user can start
        ''' typing straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the product selector already narrowed by this screen's attribute filters (type,
        ''' category, subcategory, producer, region, colour, variety, vintage and the wine flags).
        ''' ProductID is passed as Nothing, so no product is preselected.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Dim selectorResult = App.MainForm.OpenDialog(GetType(Screens.Product.Selector.Configuration), New Screens.Product.Selector.SpawnParameters With {.Main_ColourID = _cfg.Fields.ColourIDFilterComboBox.SelectedValue, .Main_RegionID = _cfg.Fields.FilterRegionIDFilterComboBox.SelectedValue, .Main_ProductVarietyID = _cfg.Fields.FilterVarietyIDFilterComboBox.SelectedValue, .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked, .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .Main_Vintage = _cfg.Fields.VintageFilterTextBox.Value, .ProductID = Nothing})
                ' On Cancel both the stored ProductID and its display text stay as they were.
                ' Otherwise both are taken from the dialog's Fields.
                If Not selectorResult.Result = Windows.Forms.DialogResult.Cancel Then
                    Dim selectorFields As Screens.Product.Selector.Fields = CType(selectorResult.Fields, Screens.Product.Selector.Fields)
                    .ProductID = selectorFields.ProductID
                    .ProductIDFilterSelector.Value = selectorFields.ProductFullName
                End If
            End With
        End Sub

        ''' <summary>
        ''' The supplier selector gets no seed values from this screen's filters. It only receives
        ''' SupplierID Nothing.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' The dialog result's Fields are cast to the supplier selector's Fields type. A
                ' result from another screen type would fail that cast.
                Dim selectorResult = App.MainForm.OpenDialog(GetType(Screens.Supplier.Selector.Configuration), New Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
                If Not selectorResult.Result = Windows.Forms.DialogResult.Cancel Then
                    Dim selectorFields As Screens.Supplier.Selector.Fields = CType(selectorResult.Fields, Screens.Supplier.Selector.Fields)
                    .SupplierID = selectorFields.SupplierID
                    .SupplierIDFilterSelector.Value = selectorFields.SupplierName
                End If
            End With
        End Sub

        ''' <summary>
        ''' The common change path. Filter-button permission is recomputed from all filters, the
        ''' cached grid data is dropped, and RefreshState then disables Export because no data is
        ''' cached.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Only ModalPermissionType is set here. The other permission layers on the
                    ' Filter button are left as they are.
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Grid_DATA.CacheItem = Nothing
                    ' Before the screen is initialised, IsFilterButtonClicked and the content
                    ' panel's visibility are left untouched. After that, any filter edit hides the
                    ' results until Filter is pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' Called last, after the cache is dropped, so the new state sees the empty
                    ' cache.
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Location does not feed the product selector, so unlike the attribute filters it leaves
        ''' the chosen product in place.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Raised when the product selector's display text changes, for example from the selector
        ''' dialog or from ProductIDFilterSelector_SetDisplayValue. It does not clear ProductID,
        ''' since that is the value this text shows.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Type drives the category list, and category drives the subcategory list, so a type
        ''' change clears the chosen product and the category, then reloads or empties the category
        ''' combo.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    ' ProductType seeds the product selector dialog, so a product picked under the
                    ' old type is dropped. The selector button is re-enabled so a product can be
                    ' picked again.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' Cleared before the list is reloaded, so a category from the old type cannot
                    ' stay selected against the new type's list.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                        ' The type ID is passed as the second argument of ProductCategory.Get,
                        ' with the first left Nothing. A failed result becomes a
                        ' ScreenDataException, which the catch below turns into an abort of the
                        ' screen.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                        ' The category combo is reloaded between setting WFSV.IsSuppressEvents to
                        ' True and back to False on the same line, keyed by the PRODUCTCATEGORYID
                        ' field and labelled by PRODUCTCATEGORYNAME.
                        WFSV.IsSuppressEvents = True : .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME) : WFSV.IsSuppressEvents = False
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no type chosen, the category combo is emptied and made read-only,
                        ' so a category can only be picked once a type is set. Example: setting
                        ' type to Nothing leaves category empty and locked.
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same cascade one level down: a category change clears the product and the subcategory,
        ''' then reloads subcategories for the new category or empties and locks them.
        ''' </summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                        ' Here the category ID is the first argument of ProductSubCategory.Get and
                        ' the second is Nothing, the reverse of the category lookup's argument
                        ' positions.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                        ' The subcategory combo is reloaded between setting WFSV.IsSuppressEvents
                        ' to True and back to False, keyed and labelled by the ProductSubCategory
                        ' field names.
                        WFSV.IsSuppressEvents = True : .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME) : WFSV.IsSuppressEvents = False
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' Without a category, subcategory is emptied and read-only, the same rule
                        ' as for category without a type.
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Subcategory is the bottom of the cascade, so only the chosen product is cleared here. No
        ''' other combo is reloaded.
        ''' </summary>
        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Organic is one of the flags passed to the product selector as Main_IsOrganic. Changing
        ''' it drops the chosen product so a new one is picked under the new flag.
        ''' </summary>
        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Agency is not passed to the product selector, yet this handler still clears the chosen
        ''' product, just as the selector-seed flags do.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same as the Agency handler: toggling Vindies clears the chosen product and its text,
        ''' then runs the common change path.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The combined Agency-or-Vindies box is a separate filter with its own backup field, and
        ''' it also clears the chosen product when toggled.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same product-clearing and change path for the Not-Agency-and-Not-Vindies box. It is
        ''' backed up and locked with the other agency boxes.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Biodynamic seeds Main_IsBiodynamic in the product selector, so the chosen product is
        ''' dropped when it changes.
        ''' </summary>
        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fine Wine seeds Main_IsFineWine in the product selector. Toggling it clears the chosen
        ''' product.
        ''' </summary>
        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sparkling seeds Main_IsSparkling in the product selector. Toggling it clears the chosen
        ''' product.
        ''' </summary>
        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Vegetarian seeds Main_IsVegetarian in the product selector. Toggling it clears the
        ''' chosen product.
        ''' </summary>
        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Vegan seeds Main_IsVegan in the product selector. Toggling it clears the chosen product.
        ''' </summary>
        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Producer seeds Main_ProducerID in the product selector, so a producer change drops the
        ''' chosen product and re-enables the selector button.
        ''' </summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Region seeds Main_RegionID in the product selector. A change clears the chosen product.
        ''' </summary>
        Public Sub FilterRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Colour seeds Main_ColourID in the product selector. A change clears the chosen product.
        ''' </summary>
        Public Sub ColourIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Supplier is independent of the product filters, so a supplier change leaves the chosen
        ''' product alone.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Variety seeds Main_ProductVarietyID in the product selector. A change clears the chosen
        ''' product.
        ''' </summary>
        Public Sub FilterVarietyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs on every text change, so each keystroke in Vintage clears the chosen product. The
        ''' range check happens later, in VintageFilterTextBox_Leave.
        ''' </summary>
        Public Sub VintageFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The super-filter switch. An empty box restores and unlocks the other filters. The first
        ''' non-empty value backs them up, blanks them and locks them. Both paths then rebuild the
        ''' selector texts and run the common change path.
        ''' </summary>
        Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    ' This branch does not check _isPurchaseOrderNoSuperFilterActive, so the lock
                    ' values are written into the filters every time this handler runs with an
                    ' empty box.
                    If .PurchaseOrderNoFilterTextBox.Value Is Nothing Then
                        _isPurchaseOrderNoSuperFilterActive = False

                        'Reset Main Filters to original values
                        .DBSearchTextFilterTextBox.Value = _DBSearchTextLockValue
                        ' Parents are restored before children: type, then category, then
                        ' subcategory. That way the type handler reloads the category list for the
                        ' restored type before the category value is set.
                        .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
                        .ProductTypeIDFilterComboBox.SelectedValue = _ProductTypeIDLockValue
                        .ProductCategoryIDFilterComboBox.SelectedValue = _ProductCategoryIDLockValue
                        .ProductSubCategoryIDFilterComboBox.SelectedValue = _ProductSubCategoryIDLockValue
                        .IsOrganicFilterCheckBox.IsChecked = _IsOrganicLockValue
                        .IsBiodynamicFilterCheckBox.IsChecked = _IsBiodynamicLockValue
                        .IsFineWineFilterCheckBox.IsChecked = _IsFineWineLockValue
                        .IsSparklingFilterCheckBox.IsChecked = _IsSparklingLockValue
                        .IsVegetarianFilterCheckBox.IsChecked = _IsVegetarianLockValue
                        .IsVeganFilterCheckBox.IsChecked = _IsVeganLockValue
                        .ProducerIDFilterComboBox.SelectedValue = _ProducerIDLockValue
                        .FilterRegionIDFilterComboBox.SelectedValue = _FilterRegionIDLockValue
                        .ColourIDFilterComboBox.SelectedValue = _ColourIDLockValue
                        .SupplierID = _SupplierIDLockValue
                        '.SupplierIDFilterSelector.Value is done later in DataBinder, only depends on .SupplierID
                        .IsAgencyFilterCheckBox.IsChecked = _IsAgencyLockValue
                        .IsVindiesFilterCheckBox.IsChecked = _IsVindiesLockValue
                        .IsAgencyOrVindiesFilterCheckBox.IsChecked = _IsAgencyOrVindiesLockValue
                        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = _IsNotAgencyAndNotVindiesLockValue
                        .FilterVarietyIDFilterComboBox.SelectedValue = _FilterVarietyIDLockValue
                        .VintageFilterTextBox.Value = _VintageLockValue
                        .IsNonZeroStockFilterCheckBox.IsChecked = _IsNonZeroStockLockValue
                        ' ProductID is restored last, as restoring the filters above runs their
                        ' change handlers, which clear it. It is restored as an ID only, and its
                        ' display text is rebuilt from the ID at the end of the handler.
                        .ProductID = _ProductIDLockValue

                        ' Unlocks every filter control that the backup branch locked, selector
                        ' buttons included. The Purchase Order No box itself is never locked, so
                        ' the user can always leave the super filter.
                        .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .VintageFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                    Else
                        ' Only the switch from inactive to active backs up, blanks and locks.
                        ' Further edits to a non-empty number fall straight through to the common
                        ' tail.
                        If Not _isPurchaseOrderNoSuperFilterActive Then
                            'Back up Main fields so they can be re-set when the SuperFilter is turned off
                            _isPurchaseOrderNoSuperFilterActive = True

                            _DBSearchTextLockValue = .DBSearchTextFilterTextBox.Value
                            _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
                            ' The backup keeps the product ID, not the selector text, which is
                            ' rebuilt from the ID when the filters are restored.
                            _ProductIDLockValue = .ProductID
                            _ProductTypeIDLockValue = .ProductTypeIDFilterComboBox.SelectedValue
                            _ProductCategoryIDLockValue = .ProductCategoryIDFilterComboBox.SelectedValue
                            _ProductSubCategoryIDLockValue = .ProductSubCategoryIDFilterComboBox.SelectedValue
                            _IsOrganicLockValue = .IsOrganicFilterCheckBox.IsChecked
                            _IsBiodynamicLockValue = .IsBiodynamicFilterCheckBox.IsChecked
                            _IsFineWineLockValue = .IsFineWineFilterCheckBox.IsChecked
                            _IsSparklingLockValue = .IsSparklingFilterCheckBox.IsChecked
                            _IsVegetarianLockValue = .IsVegetarianFilterCheckBox.IsChecked
                            _IsVeganLockValue = .IsVeganFilterCheckBox.IsChecked
                            _ProducerIDLockValue = .ProducerIDFilterComboBox.SelectedValue
                            _FilterRegionIDLockValue = .FilterRegionIDFilterComboBox.SelectedValue
                            _ColourIDLockValue = .ColourIDFilterComboBox.SelectedValue
                            _SupplierIDLockValue = .SupplierID
                            _IsAgencyLockValue = .IsAgencyFilterCheckBox.IsChecked
                            _IsVindiesLockValue = .IsVindiesFilterCheckBox.IsChecked
                            _IsAgencyOrVindiesLockValue = .IsAgencyOrVindiesFilterCheckBox.IsChecked
                            _IsNotAgencyAndNotVindiesLockValue = .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked
                            _FilterVarietyIDLockValue = .FilterVarietyIDFilterComboBox.SelectedValue
                            _VintageLockValue = .VintageFilterTextBox.Value
                            _IsNonZeroStockLockValue = .IsNonZeroStockFilterCheckBox.IsChecked

                            'Clear Main Screen Filters as they are currently not used when SuperFilters are in use
                            .DBSearchTextFilterTextBox.Value = Nothing
                            ' Blanking covers every backed-up filter. Purchase Order No is then
                            ' the only value left to filter on.
                            .LocationIDFilterComboBox.SelectedValue = Nothing
                            .ProductID = Nothing
                            .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                            .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                            .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                            .IsOrganicFilterCheckBox.IsChecked = False
                            .IsBiodynamicFilterCheckBox.IsChecked = False
                            .IsFineWineFilterCheckBox.IsChecked = False
                            .IsSparklingFilterCheckBox.IsChecked = False
                            .IsVegetarianFilterCheckBox.IsChecked = False
                            .IsVeganFilterCheckBox.IsChecked = False
                            .ProducerIDFilterComboBox.SelectedValue = Nothing
                            .FilterRegionIDFilterComboBox.SelectedValue = Nothing
                            .ColourIDFilterComboBox.SelectedValue = Nothing
                            .SupplierID = Nothing
                            '.SupplierIDFilterSelector.Value is done later in DataBinder, only depends on supplier ID
                            .IsAgencyFilterCheckBox.IsChecked = False
                            .IsVindiesFilterCheckBox.IsChecked = False
                            .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                            .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
                            .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
                            .VintageFilterTextBox.Value = Nothing
                            ' Off here, whereas the Clear button sets this box on. While the super
                            ' filter is active, zero-stock lines are not excluded by this
                            ' checkbox.
                            .IsNonZeroStockFilterCheckBox.IsChecked = False

                            'Set LockPermission for the Main Screen Filter fields so they cannot be changed
                            .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            ' Value controls are locked as ReadOnly. The two selector buttons
                            ' below are Disabled, so no dialog can put a value back while the lock
                            ' holds.
                            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disabled
                            .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disabled
                            .IsAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .VintageFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        End If
                    End If

                    ' Runs on both paths and on repeat edits. After blanking, the product and
                    ' supplier texts match the cleared IDs. After a restore, they show the
                    ' restored IDs.
                    _cfg.DataBinder.ProductIDFilterSelector_SetDisplayValue()
                    _cfg.DataBinder.SupplierIDFilterSelector_SetDisplayValue()

                    ' Same tail as the other handlers: cache dropped, results hidden once
                    ' initialised, and the state recomputed.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Non-zero stock is not passed to the product selector, so toggling it leaves the chosen
        ''' product in place.
        ''' </summary>
        Public Sub IsNonZeroStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Checks the typed vintage against the text box's own MinValue and MaxValue when focus
        ''' leaves. An out-of-range value is reported and blanked.
        ''' </summary>
        Public Sub VintageFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The format pattern prints the bound as a whole number with no group separators
                ' or decimals.
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue))
                    .VintageFilterTextBox.Value = Nothing
                End If
                ' If the first check already blanked the value, the IsNot Nothing test fails here,
                ' so at most one message appears. Example: a value below MinValue shows the first
                ' message and becomes Nothing, and this check is skipped.
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue))
                    .VintageFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same bounds check for Purchase Order No. Blanking an out-of-range value empties the box
        ''' that drives the super filter.
        ''' </summary>
        Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue))
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
                ' Only reached with a non-Nothing value still in the box, so one out-of-range
                ' entry produces a single message.
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue))
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Ends the super filter without touching any filter value: the flag and every backup are
        ''' cleared and every lock is lifted. The Clear button calls it before blanking the controls
        ''' itself.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            With _cfg.Fields
                ' With the flag False, the next non-empty Purchase Order No takes a new backup
                ' rather than keeping the old one.
                _isPurchaseOrderNoSuperFilterActive = False
                _DBSearchTextLockValue = Nothing
                _LocationIDLockValue = Nothing
                _ProductIDLockValue = Nothing
                _ProductTypeIDLockValue = Nothing
                _ProductCategoryIDLockValue = Nothing
                _ProductSubCategoryIDLockValue = Nothing
                _IsOrganicLockValue = False
                _IsBiodynamicLockValue = False
                _IsFineWineLockValue = False
                _IsSparklingLockValue = False
                _IsVegetarianLockValue = False
                _IsVeganLockValue = False
                _ProducerIDLockValue = Nothing
                _FilterRegionIDLockValue = Nothing
                _ColourIDLockValue = Nothing
                _SupplierIDLockValue = Nothing
                _IsAgencyLockValue = False
                _IsVindiesLockValue = False
                _IsAgencyOrVindiesLockValue = False
                _IsNotAgencyAndNotVindiesLockValue = False
                _FilterVarietyIDLockValue = Nothing
                _VintageLockValue = Nothing
                _IsNonZeroStockLockValue = False

                ' Same set of controls the backup branch locks, so no control is left read-only or
                ' disabled after a reset.
                .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .VintageFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Reports no grid data when nothing is cached, or when the cached data is empty according
        ''' to GeneralHelpers.IsEmpty. Every change handler drops the cache, so after any filter
        ''' edit this reports no data.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' OrElse short-circuits, so .Data is read only when a cache item exists.
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Recomputes the state, then rebuilds the state layer of the grid tab and Export button
        ''' permissions. Each change handler calls this last, after it drops the cache.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Resetting first clears the state permission set on the previous call.
                    ' Without the reset, a Disabled from an earlier empty result would stay on
                    ' Export after rows arrive.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()
                    ' Export is the only control given a state-based permission here. The grid tab
                    ' is only reset and re-applied.
                    If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' ApplyPermissionType runs after the state layer is set, so the control shows
                    ' the newly set state permission.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch exScreenData As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

    End Class

End Namespace
