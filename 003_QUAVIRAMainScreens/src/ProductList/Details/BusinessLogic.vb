' Drives the product list screen: it turns filter-panel edits, keyboard shortcuts, grid events and
' toolbar clicks into data reloads, report exports, navigation to other screens and permission
' changes on the screen's controls. Every handler reaches the controls, data binder and refresh
' routine through the one Configuration held in _cfg. A typical filter edit clears the cached
' items of both grids, hides the content panel and calls RefreshState; fresh data is only fetched
' once the Filter button sets IsFilterButtonClicked and calls Configuration.Refresh. Grid edits
' take another path: Grid_GridChanged revalidates the row, and Grid_RefreshControlPermissions
' locks menus, other windows, other tabs and the filters while unsaved changes exist. Save and
' Cancel then refresh the screen. Many handlers turn failures into an abort-and-close of the
' screen.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Layout.Panels.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Reports.Product
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Controls
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View


Namespace ProductList.Details


  ''' <summary>
  ''' Holds no screen data of its own beyond the last computed State; every control, data item and
  ''' refresh it uses belongs to the Configuration given to the constructor, so an instance is tied
  ''' to the screen whose Configuration it was built with.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and never replaced; no handler checks it for Nothing before use.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Last State computed by RefreshState; it keeps its default value until RefreshState has run
    ''' at least once.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property
    Private _currentState As State


    ''' <summary>
    ''' Only stores the configuration; the controls and data are reached through it later, not
    ''' prepared here.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub


    '////////////////////////////////////////////////////////////////////////////////////////////////
    ' ASSOCIATED EVENTS & METHODS
    '////////////////////////////////////////////////////////////////////////////////////////////////

    Friend Sub TabChanged(sender As Object, e As EventArgs)
      ' Switching tabs reruns the full Configuration.Refresh rather than loading only the tab that
      ' became visible.
      _cfg.Refresh()
    End Sub

    Sub ADDPRODUCTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' Opens the product details screen with default spawn parameters, so no ProductID is
        ' passed, unlike the grid buttons that open the same screen for a given row.
        App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters(), False)
      End With
    End Sub

    ''' <summary>
    ''' Builds the Excel product report from the values currently shown in the filter panel,
    ''' including filters not yet applied with the Filter button, and from the stored SupplierID
    ''' field rather than the selector's displayed name. Exceptions are caught here and shown to the
    ''' user; unlike the filter handlers, nothing here closes the screen.
    ''' </summary>
    Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Try
          ' Arguments are matched to the report by position, so their order must follow the report
          ' constructor. Calling .Value on an unset checkbox throws. That error, like any other
          ' not of type CacheItemException, is logged and its message is shown to the user.
          Dim report As New ReportHelper(New QUAVIRA.Common.Reports.Product.Excel.Report(CStr(.DBSearchTextFilterTextBox.Value), .IsUserProductFilterCheckBox.IsChecked.Value, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .SearchRegionIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .ProductTagIDFilterComboBox.SelectedValue, .ProductVarietyIDFilterComboBox.SelectedValue, .ColourIDFilterComboBox.SelectedValue, .VintageFilterTextBox.Value, .MinProductStrengthFilterTextBox.Value, .MaxProductStrengthFilterTextBox.Value, .ExciseCodeIDFilterComboBox.SelectedValue, .AddedDateFromFilterDatePicker.Value, .IsPendingFilterCheckBox.IsChecked.Value, .IsWebAlwaysFilterCheckBox.IsChecked.Value, .IsWebIfStockFilterCheckBox.IsChecked.Value, .IsWebBondedFilterCheckBox.IsChecked.Value, .IsWebDutyPaidFilterCheckBox.IsChecked.Value, .IsActiveFilterCheckBox.IsChecked.Value))
          ' A False result means the report did not open; the helper's own ErrorMessage is shown
          ' as it stands.
          If Not report.OpenAsExcel Then
            MessageBoxHelper.ShowOK(report.ErrorMessage)
          End If
        Catch ex As CacheItemException
          ' CacheItemException carries a message written for users, so that text is shown instead
          ' of the raw exception message.
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
        End Try
      End With
    End Sub


    ''' <summary>
    ''' The label report takes no filter arguments; whether its button can be clicked is decided by
    ''' RefreshState from the user-product filter and the grid state.
    ''' </summary>
    Sub ExportLabelReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Try
          Dim report As New ReportHelper(New QUAVIRA.Common.Reports.Label.Excel.Report())
          If Not report.OpenAsExcel Then
            MessageBoxHelper.ShowOK(report.ErrorMessage)
          End If
        Catch ex As CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Goes through _cfg.BusinessLogic rather than calling DBUserProduct_Clear on this instance,
    ''' and ignores the Boolean it returns.
    ''' </summary>
    Sub DBUserProduct_ClearButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        _cfg.BusinessLogic.DBUserProduct_Clear()
      End With
    End Sub

    ''' <summary>handles key press events for shortcuts where focus is not on a control</summary>
    Sub KeyDown(e As KeyEventArgs)
      ' Each recognised key ends the handler with Exit Sub whether or not its action ran, and
      ' other keys pass through untouched. The tests run in order, so Alt+F12 and Alt+F11 behave
      ' like plain F12 and F11. The Alt shortcuts act only while the target button's current
      ' permission is Access; they select the button and then call its click handler with Nothing
      ' arguments.
      Try

        Dim f = _cfg

        With f

          'grids save and cancel
          If e.KeyCode = Keys.F12 Then
            ' F12 only moves focus to the Save button when the Grid tab is showing; it does not
            ' save, unlike Alt+S below.
            If f.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Reached for Alt+S, since the comparison binds tighter than And. The save is run
            ' through GridSaveButton_Click, which repeats the Access check itself.
            If f.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Access AndAlso f.Fields.Tabs.SelectedTab = "Grid" Then
              f.Fields.GridSaveButton.Select()
              f.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
            Exit Sub

          ElseIf e.KeyCode = Keys.F11 Then
            ' F11 only focuses the Cancel button; Alt+C below actually runs CancelButton_Click,
            ' which refreshes the whole screen.
            If f.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' Cancel by shortcut needs both Access on the Cancel button and the Grid tab selected,
            ' matching the Alt+S rule.
            If f.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Access AndAlso f.Fields.Tabs.SelectedTab = "Grid" Then
              f.Fields.GridCancelButton.Select()
              f.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Sub

          ElseIf e.KeyCode = Keys.F4 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so F4 highlights
            ' the button that would expand it, and otherwise the one that would collapse it; no
            ' panel change happens here.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub

          ElseIf e.Alt And e.KeyCode = Keys.F Then
            ' Alt+F runs the same path as the Filter button, so it does nothing while filter
            ' validation or pending grid edits have set that button below Access.
            If f.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then
              f.Fields.FilterPanelFilterButton.Select()
              f.BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub

          ElseIf e.Alt And e.KeyCode = Keys.L Then
            ' Alt+L resets every filter through ClearFilterButton_Click, again only while the
            ' Clear button has Access.
            If f.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then
              f.Fields.FilterPanelClearButton.Select()
              f.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub

          End If
        End With

      Catch ex As ScreenDataException
        ' A failure here, including one raised by the click handlers invoked above, marks the
        ' screen for abort; the Finally block then takes the critical-error path.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        ' Tested in Finally so that an abort flag already set on this screen, not only one set by
        ' this call, leads to ScreenCriticalError.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Loads the main grid on demand: the grid control is initialised on first use, and its data is
    ''' fetched only when the check below finds it stale.
    ''' </summary>
    Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' The reload is skipped only when the screen is initialised, the grid holds no unsaved edits
      ' and Grid_DATA is still valid; a dirty grid or an invalid data item always goes on to
      ' Refresh_Grid.
      If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
      _cfg.DataBinder.Refresh_Grid()
      ' Only the dependency layer of the grid's permissions is set here; its modal layer is driven
      ' separately by Grid_RefreshControlPermissions.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Access
    End Sub

    ''' <summary>
    ''' Same initialise-then-load pattern as RefreshGrids_GridTab, applied to the label grid and its
    ''' own data item.
    ''' </summary>
    Sub RefreshGrids_Product_LabelTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Product_LabelGrid.IsInitialised Then _cfg.Fields.Product_LabelGrid.Initialise()
      If _cfg.IsInitialised AndAlso Not _cfg.Fields.Product_LabelGrid.IsDirty AndAlso Product_LabelGrid_DATA.IsValid Then Exit Sub
      _cfg.DataBinder.Refresh_Product_LabelGrid()
      _cfg.Fields.Product_LabelGrid.ControlPermissions.DependencyPermissionType = PermissionType.Access
    End Sub

    ''' <summary>
    ''' A Nothing row skips the per-row revalidation; the control permissions are recomputed either
    ''' way, with this grid's name and the DataChange interaction type.
    ''' </summary>
    Sub Grid_GridChanged(sender As Object, row As GridRow)
      If row IsNot Nothing Then
        ' Stores the row's validity in the ISVALID column, which Grid_IsValid scans later; because
        ' Grid_RowIsValid only rejects a Nothing row, the stored value is True here.
        row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      End If
      Grid_RefreshControlPermissions(UserInteractionType.DataChange, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Dispatches grid buttons by their name string; a name not listed does nothing. Every branch
    ''' needs a ProductID on the row and passes it, cast to Integer?, to the screen it opens, so a
    ''' row without one opens nothing.
    ''' </summary>
    Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName

          Case "GRID_EDITPRODUCTSELECTIONBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            ' IsSelection and IsNotSelection are tested separately rather than as either/or, so a
            ' row with both set opens two screens and a row with neither opens none.
            If CBool(row.Value(Fields.Grid_Columns.IsSelection)) Then
              App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)
            End If
            If CBool(row.Value(Fields.Grid_Columns.IsNotSelection)) Then
              App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)
            End If

          Case "GRID_VIEWSTOCK_TOTALBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.Stock_Total.List.Configuration), New Screens.Stock_Total.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)

          Case "GRID_VIEWSTOCK_LOCATIONBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.Stock_Location.List.Configuration), New Screens.Stock_Location.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)

          Case "GRID_VIEWSTOCK_MANAGEBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            ' StockTypeID is passed as a fixed 1 here and on the two price screens below, whatever
            ' the row holds.
            App.MainForm.OpenScreen(GetType(Screens.Stock_Manage.List.Configuration), New Screens.Stock_Manage.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?), .StockTypeID = 1}, False)

          Case "GRID_VIEWBONDEDSTOCKBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            ' The bonded stock screen is opened with IsNonZeroStock set to False for this product.
            App.MainForm.OpenScreen(GetType(Screens.BondedStock.List.Configuration), New Screens.BondedStock.List.SpawnParameters With {.IsNonZeroStock = False, .ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)

          Case "GRID_VIEWPRODUCTPRICEBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.ProductPrice.List.Configuration), New Screens.ProductPrice.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?), .StockTypeID = 1}, False)

          Case "GRID_VIEWSUPPLIERPRICEBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.SupplierPrice.List.Configuration), New Screens.SupplierPrice.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?), .StockTypeID = 1}, False)

          Case "GRID_VIEWSTOCKTARGETBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.StockTarget.List.Configuration), New Screens.StockTarget.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)

          Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            ' Besides ProductID this passes the row's ProductTypeID, which may be Nothing,
            ' together with IsCurrent and IsOurStock both True.
            App.MainForm.OpenScreen(GetType(Screens.Stock_Movement.List.Configuration), New Screens.Stock_Movement.List.SpawnParameters With {.IsCurrent = True, .IsOurStock = True, .ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?), .ProductTypeID = CType(row.Value(Fields.Grid_Columns.ProductTypeID), Integer?)}, False)

          Case "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(Screens.PurchaseOrderLine_Analysis.List.Configuration), New Screens.PurchaseOrderLine_Analysis.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), Integer?)}, False)

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Acts only on clicks in the error-button column of a row whose error flag is set, as the save
    ''' error summary tells the user to do; every other click is ignored.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
          ' Empty error text falls back to a generic message, so a click on a flagged row always
          ' produces a dialog.
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' A double-click acts as the edit button when that button has Access, or when it is only
    ''' modally restricted while being neither a data action nor itself modal; in any other case the
    ''' double-click does nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        'all clicks go to details
        If Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.CurrentPermissionType = PermissionType.Access OrElse
           (Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso Not Fields.Grid_Columns.EditProductSelectionButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITPRODUCTSELECTIONBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Clearing both cached items makes the next Configuration.Refresh load fresh data for the
    ''' current filters; IsFilterButtonClicked is set True before that refresh, and every filter
    ''' change handler sets it back to False.
    ''' </summary>
    Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        Product_LabelGrid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Resets every filter control and the spawn parameters, then refreshes with
    ''' IsFilterButtonClicked False, the same flag state the change handlers leave behind.
    ''' </summary>
    Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        Product_LabelGrid_DATA.CacheItem = Nothing
        ' Replacing the spawn parameters discards the values the screen was opened with, so they
        ' cannot reapply themselves on the next refresh.
        _cfg.SpawnParameters = New SpawnParameters()
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsUserProductFilterCheckBox.IsChecked = False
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
        .SearchRegionIDFilterComboBox.SelectedValue = Nothing
        ' SupplierID is a plain field kept beside the selector, which shows only the supplier
        ' name, so both are cleared together; clearing only one would leave them out of step.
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
        .ExciseCodeIDFilterComboBox.SelectedValue = Nothing
        .AddedDateFromFilterDatePicker.Value = Nothing
        .IsPendingFilterCheckBox.IsChecked = False
        .IsWebAlwaysFilterCheckBox.IsChecked = False
        .IsWebIfStockFilterCheckBox.IsChecked = False
        .IsWebBondedFilterCheckBox.IsChecked = False
        .IsWebDutyPaidFilterCheckBox.IsChecked = False
        ' IsActive is the only filter reset to True; every other checkbox goes back to False and
        ' every other value to Nothing.
        .IsActiveFilterCheckBox.IsChecked = True
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus is handed on from the first control in the content panel, found by
    ''' its panel id.
    ''' </summary>
    Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub
    ''' <summary>
    ''' Expanding moves focus into the filter panel at its first filter control instead.
    ''' </summary>
    Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the supplier selector as a dialog with no supplier preselected; a Cancel result leaves
    ''' the current supplier filter unchanged.
    ''' </summary>
    Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Supplier.Selector.Configuration), New Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
        If result.Result <> DialogResult.Cancel Then
          ' The ID is stored before the display name, so SupplierIDFilterSelector_TextChanged,
          ' which tests SupplierID, already sees the new ID if it runs on that text change.
          .SupplierID = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierID
          .SupplierIDFilterSelector.Value = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierName
        End If
      End With
    End Sub

    ''' <summary>
    ''' Pattern shared by every filter change handler below: revalidate all filters and set the
    ''' Filter button's access, uncheck the user-product filter when this filter now has a value,
    ''' discard both grids' cached data, and once the screen is initialised mark filters as not
    ''' applied and hide the results, then call RefreshState. No data is reloaded here; that waits
    ''' for the Filter button.
    ''' </summary>
    Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            ' Filters_IsValid judges the whole panel, not only this box, so a change here can also
            ' re-enable a button that another field had disabled.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If

          ' Search text and the user-product filter are kept apart: any text unchecks the
          ' checkbox, while clearing the text leaves the checkbox as it is.
          If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
            .IsUserProductFilterCheckBox.IsChecked = False
          End If
          ' Nulling the cached items marks both grids as needing new data, and GetState reads
          ' these same items when building the State.
          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          ' Before the screen is initialised these two steps are skipped, so filter values set
          ' during startup neither hide the content panel nor reset the flag.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          ' RefreshState runs even before initialisation, recomputing the toolbar permissions from
          ' the caches just cleared.
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' On top of the shared steps, a product type change cascades into the category box: its
    ''' selection is cleared and its list reloaded for the new type, or emptied and restricted when
    ''' no type is chosen.
    ''' </summary>
    Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If
          ' The previous category may not belong to the new type, so the selection is cleared
          ' before the list is replaced.
          .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
          If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
            ' ProductCategory.Get takes the type ID as its second argument with the first left
            ' Nothing; ProductSubCategory.Get in the next handler takes its category ID first
            ' instead, so the positions must not be swapped.
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
            ' A failed lookup is raised as a ScreenDataException, which the Catch below turns into
            ' an abort and close of the screen.
            If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
            ' WFSV.IsSuppressEvents is switched on only around Initialize and off straight after,
            ' so the earlier selection reset and the permission change that follows are not
            ' covered by it.
            WFSV.IsSuppressEvents = True
            .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
            WFSV.IsSuppressEvents = False
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Access
          Else
            ' With no type there is nothing to list, so the box is emptied and its dependency
            ' permission drops to Modal until a type is chosen.
            .ProductCategoryIDFilterComboBox.Clear()
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The same cascade one level down: a category change clears the sub-category and reloads its
    ''' list for the chosen category, or empties and restricts it when no category is chosen.
    ''' </summary>
    Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If
          .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
          If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
            ' Here the category ID is the first argument and the second is Nothing.
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
            If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
            WFSV.IsSuppressEvents = True
            .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
            WFSV.IsSuppressEvents = False
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Access
          Else
            .ProductSubCategoryIDFilterComboBox.Clear()
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sub-category is the bottom of the cascade, so only the shared steps run, with its own
    ''' selection deciding whether the user-product filter is unchecked.
    ''' </summary>
    Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProductSubCategoryIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Producer changes run only the shared steps; any chosen producer unchecks the user-product
    ''' filter.
    ''' </summary>
    Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProducerIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Region changes follow the same shared steps, keyed on the region selection.
    ''' </summary>
    Sub SearchRegionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .SearchRegionIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Unlike the combo handlers, this tests the stored SupplierID rather than the control's value,
    ''' since the selector itself holds only the supplier name.
    ''' </summary>
    Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .SupplierID.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Tag changes run the shared steps, keyed on the tag selection.
    ''' </summary>
    Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProductTagIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Variety changes run the shared steps, keyed on the variety selection.
    ''' </summary>
    Sub ProductVarietyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ProductVarietyIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Colour changes run the shared steps, keyed on the colour selection.
    ''' </summary>
    Sub ColourIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ColourIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Range limits are not enforced while typing; VintageFilterTextBox_Leave checks them when
    ''' focus leaves the box.
    ''' </summary>
    Sub VintageFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If

          If .VintageFilterTextBox.Value IsNot Nothing Then
            .IsUserProductFilterCheckBox.IsChecked = False
          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The strength boxes do not uncheck the user-product filter; they only revalidate, drop the
    ''' cached data, hide the results and refresh the state.
    ''' </summary>
    Sub MinProductStrengthFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the minimum-strength handler, for the maximum box; its range is checked on
    ''' leaving the box.
    ''' </summary>
    Sub MaxProductStrengthFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Excise code changes run the shared steps, keyed on the excise code selection.
    ''' </summary>
    Sub ExciseCodeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .ExciseCodeIDFilterComboBox.SelectedValue.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Date changes run the shared steps; any chosen date unchecks the user-product filter.
    ''' </summary>
    Sub AddedDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          If .AddedDateFromFilterDatePicker.Value.HasValue Then
            .IsUserProductFilterCheckBox.IsChecked = False

          End If

          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' IsActive is the only checkbox handled in this class, and it never touches the user-product
    ''' filter, so active and user-product filtering can be combined.
    ''' </summary>
    Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
      Try
        With _cfg.Fields


          'enable or disable the filter button
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
          End If


          Grid_DATA.CacheItem = Nothing
          Product_LabelGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub


    '////////////////////////////////////////////////////////////////////////////////////////////////
    ' BESPOKE SCREEN CODE CREATED HERE DOWN
    '////////////////////////////////////////////////////////////////////////////////////////////////

    Sub VintageFilterTextBox_Leave(sender As Object, e As EventArgs)
      ' Runs on leaving the box: a value outside the control's MinValue to MaxValue range is
      ' reported and cleared. The two checks run in turn, so once the first clears the value the
      ' second sees Nothing and stays silent.
      With _cfg.Fields
        If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
          ' The all-hash format prints the bound as a whole number without group separators or
          ' decimals, for example 1900 as 1900; a bound of 0 would print as an empty string.
          MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue))
          .VintageFilterTextBox.Value = Nothing
        End If
        If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue))
          .VintageFilterTextBox.Value = Nothing
        End If
      End With
    End Sub

    Sub MinProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
      ' Same range check for the minimum-strength box, using that box's own limits.
      With _cfg.Fields
        If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
          ' The p2 format multiplies by 100 and shows two decimals with the culture's percent
          ' sign, so a bound of 0.005 is shown as 0.50 %.
          MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue))
          .MinProductStrengthFilterTextBox.Value = Nothing
        End If
        If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue))
          .MinProductStrengthFilterTextBox.Value = Nothing
        End If
      End With
    End Sub

    Sub MaxProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
      ' Mirrors the minimum-strength check with the maximum box's own limits and the same p2
      ' formatting.
      With _cfg.Fields
        If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be less than {0:p2}", .MaxProductStrengthFilterTextBox.MinValue))
          .MaxProductStrengthFilterTextBox.Value = Nothing
        End If
        If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be greater than {0:p2}", .MaxProductStrengthFilterTextBox.MaxValue))
          .MaxProductStrengthFilterTextBox.Value = Nothing
        End If
      End With
    End Sub

    Sub AddedDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
      ' Dates before MinValue or after MaxValue are reported in day/month/year form and cleared;
      ' the HasValue guard skips an empty picker, and after the first clears the value the second
      ' check is skipped too.
      With _cfg.Fields
        If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso .AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Added Since Date' cannot be before {0:dd/MM/yyyy}", .AddedDateFromFilterDatePicker.MinValue))
          .AddedDateFromFilterDatePicker.Value = Nothing
        End If
        If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso .AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Added Since Date' cannot be after {0:dd/MM/yyyy}", .AddedDateFromFilterDatePicker.MaxValue))
          .AddedDateFromFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Recomputes the application-wide lock that pending grid edits impose. Locking or unlocking
    ''' menus, other windows, other tabs and every filter and toolbar control happens only when the
    ''' dirty state changes; the Save and Cancel buttons and the grid's applied permissions are
    ''' recomputed on every call.
    ''' </summary>
    Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields

        Const screenTabName As String = "Grid"
        ' Static, so it keeps its value between calls on this instance and starts False. For
        ' example, the first edit finds isDirty True against False and locks everything; later
        ' edits find both True and skip the block; the next call that finds isDirty False unlocks
        ' again.
        Static wasModal As Boolean

        ' --- is screen data grid dirty------------------------------------------------------
        Dim isDirty = _cfg.DataBinder.IsDirty
        ' Pending edits reported by either the data binder or the grid control count as dirty.
        If _cfg.Fields.Grid.IsDirty Then isDirty = True

        ' --- is screen data grid valid--------------------------------------------------------
        Dim dataIsValid = True
        ' Validity only gates the Save button below; it has no effect on the lock.
        If Not Grid_IsValid() Then dataIsValid = False

        ' ~~~ PERMISSION POINT ~~~~~~~~~~~~~~~~~~

        '--- detect change in state ---
        If wasModal <> isDirty Then
          wasModal = isDirty
          ' The main form's IsModal follows this screen's dirty state for as long as the lock is
          ' applied.
          App.MainForm.IsModal = isDirty

          Dim tabsPermission As PermissionType
          Dim tabsButtonPermission As PermissionType
          If isDirty Then
            tabsPermission = PermissionType.Modal
            tabsButtonPermission = PermissionType.ReadOnly
          Else
            tabsPermission = PermissionType.Access
            tabsButtonPermission = PermissionType.Access
          End If

          ' Other windows, both menus and every tab except this screen's Grid tab get Modal while
          ' dirty and Access once clean.
          App.MainForm.SetNonActiveWindows(tabsPermission)
          'bespoke permissions
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = tabsPermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = tabsPermission
          SetScreenTabModalPermissionType(screenTabName, tabsPermission)

          ' --- This screen ------------------------------------------------------------

          '---- from here down, reflects any form level (root data table) permissions
          'default
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsUserProductFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .SearchRegionIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = tabsPermission
          .SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .IsAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProductTagIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ProductVarietyIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ColourIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .VintageFilterTextBox.ControlPermissions.ModalPermissionType = tabsPermission
          .MinProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = tabsPermission
          .MaxProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = tabsPermission
          .ExciseCodeIDFilterComboBox.ControlPermissions.ModalPermissionType = tabsPermission
          .AddedDateFromFilterDatePicker.ControlPermissions.ModalPermissionType = tabsPermission
          .IsPendingFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsWebAlwaysFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsWebIfStockFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsWebBondedFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsWebDutyPaidFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = tabsPermission
          ' Filter, Clear and the toolbar buttons take the button permission. The filter change
          ' handlers also write the Filter button's modal permission from Filters_IsValid, so
          ' whichever runs last decides it.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .AddProductButton.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .ExportReportButton.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .ExportLabelReportButton.ControlPermissions.ModalPermissionType = tabsButtonPermission
          .DBUserProduct_ClearButton.ControlPermissions.ModalPermissionType = tabsButtonPermission

          'on grid
          Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.ModalPermissionType = tabsPermission
          Fields.Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = tabsPermission
        End If

        ' --- SAVE AND CANCEL BUTTONS ------------------------------------

        If isDirty AndAlso dataIsValid Then
          ' Save needs both pending edits and a valid grid, while Cancel only needs pending edits;
          ' for example, an edited grid holding a row whose ISVALID is False allows Cancel but not
          ' Save.
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Access
        Else
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If
        If isDirty Then
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Access
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If
        ' Applied once the Save and Cancel states are final, so the grid picks up this call's
        ' permissions.
        .Grid.ApplyPermissionType()

      End With
    End Sub


    ''' <summary>
    ''' Sets a modal permission on every screen tab except the one named; only Grid and
    ''' Product_Label are recognised, so any other name applies it to both tabs.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Grid" Then .GridTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "Product_Label" Then .Product_LabelTab.ControlPermissions.ModalPermissionType = permissionType
      End With
    End Sub

    ''' <summary>
    ''' Valid when the grid is read-only or has no data; otherwise invalid as soon as any row's
    ''' ISVALID flag is False, and when none is, a dirty grid must also have a current row that
    ''' passes Grid_RowIsValid.
    ''' </summary>
    Function Grid_IsValid() As Boolean
      With _cfg.Fields
        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .Grid.Data Is Nothing Then Return True
        ' Reads ISVALID by column name from the underlying DataTable, so the value stored by
        ' Grid_GridChanged is what decides here.
        If Not .Grid.Data.AsEnumerable.Any(Function(row As DataRow) As Boolean
          Return Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) 'is invalid row present ?
        End Function) Then
          ' With Grid_RowIsValid as it stands, this fails only when a dirty grid has no current
          ' row.
          If .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))
          Return True
        Else
          Return False
        End If

      End With
    End Function

    ''' <summary>
    ''' Rejects only a missing row; any row object passes. Both the ISVALID column and Grid_IsValid
    ''' rely on this result, so a rule added here changes what Save accepts and which new rows
    ''' Grid_Leave deletes.
    ''' </summary>
    Function Grid_RowIsValid(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields
        If row Is Nothing Then Return False
        Return True
      End With
    End Function

    Protected Function GetState() As State
      With _cfg.Fields
        ' Builds the State from two flags: True when both grids' cached items are Nothing, and the
        ' result of GeneralHelpers.ExactMatch between the user-product checkbox's nullable
        ' IsChecked and False.
        Return New State(Grid_DATA.CacheItem Is Nothing AndAlso Product_LabelGrid_DATA.CacheItem Is Nothing, GeneralHelpers.ExactMatch(.IsUserProductFilterCheckBox.IsChecked, False))
      End With
    End Function

#Region "Save / Cancel supporting methods"
    ''' <summary>
    ''' Recomputes _currentState, resets the state permissions of both tabs and the three toolbar
    ''' buttons, sets ReadOnly where the new State requires, then applies them. ResetState is called
    ''' before any new restriction is set, so a restriction from the previous call does not carry
    ''' over.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          '-- reset the control permissions --
          .GridTab.ControlPermissions.ResetState()
          .Product_LabelTab.ControlPermissions.ResetState()
          .ExportReportButton.ControlPermissions.ResetState()
          .ExportLabelReportButton.ControlPermissions.ResetState()
          .DBUserProduct_ClearButton.ControlPermissions.ResetState()

          '-- start applying permissions --
          If _currentState.HasInvalidGrid Then
            ' HasInvalidGrid makes all three buttons read-only, and IsNotUserProductFilter
            ' additionally restricts the label export and the clear button. For example, with
            ' HasInvalidGrid False and IsNotUserProductFilter True, only the Excel export keeps
            ' its access from this layer.
            .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If
          If _currentState.HasInvalidGrid Then
            .ExportLabelReportButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If
          If _currentState.IsNotUserProductFilter Then
            .ExportLabelReportButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.HasInvalidGrid Then
            .DBUserProduct_ClearButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If
          If _currentState.IsNotUserProductFilter Then
            .DBUserProduct_ClearButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' Applying after every state flag is set means each button's final access reflects both
          ' conditions at once.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .ExportLabelReportButton.ControlPermissions.ApplyPermissionType()
          .DBUserProduct_ClearButton.ControlPermissions.ApplyPermissionType()

          '-- tab headers ---
          .GridTab.ControlPermissions.ApplyPermissionType()
          ' The tabs get no state restriction of their own here; they are only reset and
          ' reapplied.
          .Product_LabelTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Saves the grid through the data binder, then refreshes the whole screen on success, or on
    ''' failure reloads only the grid and shows the error summary.
    ''' </summary>
    Sub GridSaveButton_Click(sender As Object, e As EventArgs)

      '1. local variable declarations
      Dim dataIsValid = True
      Dim success = True
      Dim isPartialSuccess As Boolean = False

      With _cfg.Fields

        'no permission point: could potentially save data that was visible, but no control rights, in its previous state
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Access Then Exit Sub


        ' dataIsValid is never changed after its declaration, so this block always runs once the
        ' permission check has passed.
        If dataIsValid Then

          '2. save any data changes
          If success Then success = _cfg.DataBinder.Grid_Save()

          '3. handle partial success
          If .Grid.IsPartialSuccess Then isPartialSuccess = True

          '4. define or clear (on success) the page level error message
          If .Grid.HasError Then
            ' ErrorCount fills the summary, so three failed rows give "3 record(s) could not be
            ' saved..."; a save without errors clears any earlier summary.
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If

        End If

        '5. refresh or handle non-refresh
        If dataIsValid And success Then
          ' A successful save triggers the full Configuration.Refresh.
          _cfg.Refresh()
        Else
          If dataIsValid Then
            ' On failure only the grid is reloaded, and the summary is shown only when errors were
            ' recorded, so a failure without recorded errors shows no dialog.
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
          End If
        End If

      End With

    End Sub
    ''' <summary>
    ''' Cancel does no grid-specific undo; it only reruns Configuration.Refresh.
    ''' </summary>
    Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.Refresh()
      End With
    End Sub
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Leaving an invalid grid while on a new row deletes that row, so the unfinished row does
        ' not stay behind; existing rows are never deleted here.
        If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then .Grid.DeleteCurrentRow()
      End With
    End Sub
#End Region

    ''' <summary>
    ''' Asks for confirmation, runs the clear procedure, refreshes the screen and returns whether
    ''' the clear succeeded; answering No returns False at once, with no refresh.
    ''' </summary>
    Friend Function DBUserProduct_Clear() As Boolean
      With _cfg.Fields
        Dim abort As String = "Are you sure you want to clear your Label Report Selections?"
        ' The prompt is a fixed non-empty text, so the IsNullOrEmpty test always passes and the
        ' question is always asked.
        If Not String.IsNullOrEmpty(abort) AndAlso MessageBoxHelper.ShowYesNo(abort) = DialogResult.No Then Return False
        Dim result As ProcResult
        Dim success As Boolean = True
        result = RENNONOR.DataLayer.DBUserProduct_Clear.Execute() 'do this here, and not in data layer - as this includes an exec of a stored procedure.
        If Not result.Success Then
          success = False
          ' Validation failures are shown but not logged; any other failure is logged and then
          ' shown.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If
        ' The screen is refreshed whether or not the clear succeeded, once the user has confirmed.
        _cfg.Refresh()
        Return success
      End With
    End Function

  End Class
End Namespace
