' Runs the client stock list screen, answering filter-panel edits, grid row buttons, keyboard
' shortcuts and toolbar buttons through the Configuration held in _cfg. Every filter change
' handler follows the same path: it re-checks Filters_IsValid to gate the Filter button, drops the
' cached grid data in Grid_DATA, hides the results until Filter is pressed again, and calls
' RefreshState so the export button follows whether grid data exists. Typing a sales or purchase
' order number turns on a super filter that copies every other filter into the shared lock fields,
' blanks and locks those controls, and puts them back when the number is removed. Handler errors
' go to _cfg.SetAbortAndClose, and a Finally block hands the screen to
' MainForm.ScreenCriticalError whenever the abort flag is set. The Filter, Clear and refresh paths
' end in _cfg.Refresh.
Imports CloudStreet.WinForms
Imports Telerik.WinControls
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.ClientStock.Excel
Imports QUAVIRA.Common.Structures

Namespace ClientStock.List

  ''' <summary>
  ''' Holds one screen's handlers. Every member reaches controls, data binding and screen flags
  ''' through the single Configuration given to the constructor, so an instance only acts on that
  ''' one screen.
  ''' </summary>
  Public Class BusinessLogic

#Region "Private Fields"

    ''' <summary>
    ''' Set once in the constructor and never replaced. It supplies Fields, DataBinder, the flags
    ''' IsInitialised, IsFilterButtonClicked and IsAbortAndClose, and the Refresh call that most
    ''' handlers end with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "State"

    ''' <summary>
    ''' Written only by RefreshState. It stays Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Returns the state from the last RefreshState call and does not recompute it, so it can lag
    ''' behind the grid cache if that changed after the last refresh.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property


#Region "Super Filter Fields"

    ''' <summary>
    ''' True while the sales order number super filter holds a snapshot in the lock fields. It stops
    ''' each later keystroke in that box from taking a second snapshot of the already blanked
    ''' filters.
    ''' </summary>
    Private _isSalesOrderNoSuperFilterActive As Boolean

    ''' <summary>
    ''' Purchase order counterpart of the sales order flag. Both flags share the one set of lock
    ''' fields below.
    ''' </summary>
    Private _isPurchaseOrderNoSuperFilterActive As Boolean

    ''' <summary>
    ''' Snapshot fields filled when a super filter switches on and written back when its box is
    ''' emptied. The Integer? fields hold Nothing when no item was selected. The Boolean fields hold
    ''' IsChecked.Value and are False after ResetSuperFilterValues.
    ''' </summary>
    Private _DBSearchTextLockValue As String
    Private _LocationIDLockValue As Integer?
    Private _ClientIDLockValue As Integer?
    Private _ProductIDLockValue As Integer?
    Private _ProductTypeIDLockValue As Integer?
    Private _ProductCategoryIDLockValue As Integer?
    Private _ProductSubCategoryIDLockValue As Integer?
    Private _IsOrganicLockValue As Boolean
    Private _IsBiodynamicLockValue As Boolean
    Private _IsFineWineLockValue As Boolean
    Private _IsSparklingLockValue As Boolean
    Private _IsVegetarianLockValue As Boolean
    Private _IsVeganLockValue As Boolean
    Private _ProducerIDLockValue As Integer?
    Private _FilterRegionIDLockValue As Integer?
    Private _FilterVarietyIDLockValue As Integer?
    Private _ColourIDLockValue As Integer?
    Private _IsWWAgencyLockValue As Boolean
    Private _IsNotWWAgencyLockValue As Boolean
    Private _IsWooCommerceLockValue As Boolean
    Private _IsNotWooCommerceLockValue As Boolean
    Private _IsNonZeroStockLockValue As Boolean

#End Region

#End Region


    ''' <summary>
    ''' Only stores the configuration. CurrentState stays Nothing until RefreshState is first
    ''' called.
    ''' </summary>
    Public Sub New(config As Configuration)
      Me._cfg = config
    End Sub


    ''' <summary>
    ''' Calls RefreshClientStock through _cfg.BusinessLogic rather than Me. Its Boolean result is
    ''' not used here, because any failure message has already been shown inside that method.
    ''' </summary>
    Public Sub RefreshClientStockButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.BusinessLogic.RefreshClientStock()

      End With
    End Sub


    ''' <summary>
    ''' Builds the Excel report from the live filter controls. Every filter handler clears the grid
    ''' cache and calls RefreshState, which disables this button when there is no grid data. The
    ''' values read here therefore normally match the filters behind the loaded grid.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          ' The arguments are matched to the Report constructor by position, so their order must
          ' follow its parameter list. ClientID and ProductID come from the Fields properties
          ' chosen through the selectors, not from the selector text. Each IsChecked is read
          ' through .Value, so an unset check box raises an exception, and the general Catch below
          ' reports it.
          Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.ClientStock.Excel.Report(
                                                                 .DBSearchTextFilterTextBox.Value,
                                                                 .LocationIDFilterComboBox.SelectedValue,
                                                                 .ClientID,
                                                                 .ProductID,
                                                                 .ProductTypeIDFilterComboBox.SelectedValue,
                                                                 .ProductCategoryIDFilterComboBox.SelectedValue,
                                                                 .ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                 .IsOrganicFilterCheckBox.IsChecked.Value,
                                                                 .IsBiodynamicFilterCheckBox.IsChecked.Value,
                                                                 .IsFineWineFilterCheckBox.IsChecked.Value,
                                                                 .IsSparklingFilterCheckBox.IsChecked.Value,
                                                                 .IsVegetarianFilterCheckBox.IsChecked.Value,
                                                                 .IsVeganFilterCheckBox.IsChecked.Value,
                                                                 .ProducerIDFilterComboBox.SelectedValue,
                                                                 .FilterRegionIDFilterComboBox.SelectedValue,
                                                                 .FilterVarietyIDFilterComboBox.SelectedValue,
                                                                 .ColourIDFilterComboBox.SelectedValue,
                                                                 .SalesOrderNoFilterTextBox.Value,
                                                                 .PurchaseOrderNoFilterTextBox.Value,
                                                                 .IsWWAgencyFilterCheckBox.IsChecked.Value,
                                                                 .IsNotWWAgencyFilterCheckBox.IsChecked.Value,
                                                                 .IsWooCommerceFilterCheckBox.IsChecked.Value,
                                                                 .IsNotWooCommerceFilterCheckBox.IsChecked.Value,
                                                                 .IsNonZeroStockFilterCheckBox.IsChecked.Value))

          ' OpenAsExcel returns False on failure and leaves the reason in ErrorMessage. This path
          ' shows that reason to the user without logging anything.
          If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
          End If
        Catch ex1 As CacheItemException
          MainForm.LogCustomMethodException(ex1)
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex1.UserErrorMessage, False)
        Catch ex As Exception
          ' Any other failure is logged and its message is shown to the user.
          MainForm.LogCustomMethodException(ex)
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen. Each matched key exits straight after its action, so one
    ''' key press triggers at most one action.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          ' F11 is deliberately taken no further in this handler.
          If e.KeyCode = Keys.F11 Then Exit Sub

          ' "=" binds tighter than "And" in VB, so this reads as e.Alt And (e.KeyCode = Keys.C).
          ' Alt+C ends the handler with no action here.
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          ' F4 does not toggle the panel itself. It only highlights whichever button would change
          ' the panel's current state.
          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so the expand
            ' button is highlighted. Any other width highlights the collapse button.
            If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          ' Alt+F runs the filter only when the button's current permission is Enabled. The
          ' shortcut is therefore refused whenever the button itself would be unavailable.
          If e.Alt And e.KeyCode = Keys.F Then
            If CType(.Fields.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              ' Focus moves to the button before the filter runs, so any Leave handling on the
              ' control being edited, such as the order-number range checks, happens first.
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          ' Alt+L follows the same gate and focus step, but for the Clear button.
          If e.Alt And e.KeyCode = Keys.L Then
            If CType(.Fields.FilterPanelClearButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch ex1 As ScreenDataException
        ' A ScreenDataException carries its own error type, message, parameter text and user
        ' message, and all of them are passed through.
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        ' Any other exception is recorded with the fixed error type 19 and the exception object.
        ' The same pair appears in every handler in this class.
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' The flag is tested on every exit path, including a normal one. An abort recorded by this
        ' call or by any earlier one leads to the critical error screen here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub


    ''' <summary>
    ''' Runs when the grid tab is shown. The grid is initialised lazily on first use, and data is
    ''' reloaded only when one of three conditions holds.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If
      ' OrElse short-circuits, so the data binder refreshes when the screen is not yet
      ' initialised, the grid is dirty, or the grid data is no longer valid. If none of these
      ' holds, the grid keeps its current rows.
      If Not _cfg.IsInitialised OrElse
         _cfg.Fields.Grid.IsDirty OrElse
         Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        ' The grid's dependency permission is switched to Enabled only after a reload. If no
        ' reload happens, the grid keeps its previous dependency state.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
      End If
    End Sub


    ''' <summary>
    ''' Dispatches a grid row button by its name. A name not listed here falls through the Select
    ''' Case and does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_VIEWBONDEDSTOCKBUTTON"
            ' Rows without a sales order line ID are ignored. Every case in this Select applies
            ' the same guard before opening another screen.
            If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
            With CloudStreet.WinForms.Base.App.MainForm
              ' Opens the bonded stock list for the row's product with its non-zero stock filter
              ' switched off, in contrast to the checked default this screen uses after Clear.
              .OpenScreen(GetType(BondedStock.List.Configuration),
                        New BondedStock.List.SpawnParameters() With {
                            .IsNonZeroStock = False,
                            .ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
            End With
          ' Opens the client stock details screen for the row's sales order line.
          Case "GRID_EDITCLIENTSTOCKBUTTON"
            If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
            With CloudStreet.WinForms.Base.App.MainForm
              .OpenScreen(GetType(Details.Configuration),
                        New Details.SpawnParameters() With {
                            .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)}, False)
            End With
          ' Opens the duty-only variant of the details screen, keyed by the same sales order line
          ' ID.
          Case "GRID_EDITCLIENTSTOCK_DUTYONLYBUTTON"
            If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
            With CloudStreet.WinForms.Base.App.MainForm
              .OpenScreen(GetType(ClientStock_DutyOnly.Details.Configuration),
                        New ClientStock_DutyOnly.Details.SpawnParameters() With {
                            .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)}, False)
            End With

          ' Opens the sales order itself. The guard tests the line ID, while the spawn parameter
          ' carries the row's sales order ID.
          Case "GRID_EDITSALESORDERBUTTON"
            If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
            With CloudStreet.WinForms.Base.App.MainForm
              .OpenScreen(GetType(SalesOrder.Details.Configuration),
                          New SalesOrder.Details.SpawnParameters() With {
                              .SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
                          }, False)
            End With
        End Select
      End With
    End Sub


    ''' <summary>
    ''' Clearing the cache makes the next grid refresh load fresh data. The flag is set before
    ''' _cfg.Refresh, so it is already True when that refresh runs.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Returns every filter to its default. The order of the steps matters, because setting
    ''' controls can run their change handlers.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        ' Replaces the parameters the screen was opened with by a new default SpawnParameters
        ' object.
        _cfg.SpawnParameters = New SpawnParameters()
        ' The lock fields are reset before the order-number boxes are cleared further down. If
        ' clearing those boxes runs their change handlers, the handlers restore only blank values
        ' and not an old snapshot.
        ResetSuperFilterValues()
        .DBSearchTextFilterTextBox.Value = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        ' The ID and the selector's display text are cleared together so the two stay in step. The
        ' product pair below is handled the same way.
        .ClientID = Nothing
        .ClientIDFilterSelector.Value = Nothing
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
        .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
        .ColourIDFilterComboBox.SelectedValue = Nothing
        ' The order-number boxes are cleared after the super filter reset, for the reason given at
        ' the reset call.
        .SalesOrderNoFilterTextBox.Value = Nothing
        .PurchaseOrderNoFilterTextBox.Value = Nothing
        .IsWWAgencyFilterCheckBox.IsChecked = False
        ' The defaults are not all False: IsNotWWAgency and IsNonZeroStock start checked. These
        ' lines come after the order-number boxes are cleared, so any values restored by those
        ' boxes' handlers are overwritten with the defaults.
        .IsNotWWAgencyFilterCheckBox.IsChecked = True
        .IsWooCommerceFilterCheckBox.IsChecked = False
        .IsNotWooCommerceFilterCheckBox.IsChecked = False
        .IsNonZeroStockFilterCheckBox.IsChecked = True
        ' Leaves the Filter flag False, so the refresh runs as though Filter has not been pressed.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Collapses the panel, then moves focus to the first control of the content panel. The
    ''' FindPanelById result is cast to TableLayoutPanel and indexed at Controls(0), so that panel
    ''' must be a TableLayoutPanel with at least one child.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the panel and moves focus to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub


    ''' <summary>
    ''' Opens the client selector as a dialog with no preselected client. Any result other than
    ''' Cancel is accepted.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Client.Selector.Configuration),
                                                New Client.Selector.SpawnParameters With {.ClientID = Nothing})
        If result.Result <> DialogResult.Cancel Then
          ' The ID and the name are copied from the dialog's Fields, so the stored ID and the
          ' selector text come from the same pick. Setting the text may in turn run
          ' ClientIDFilterSelector_TextChanged.
          .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
          .ClientIDFilterSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
        End If
      End With
    End Sub

    ''' <summary>
    ''' Passes the current product-related filters as Main_ values so the product dialog can start
    ''' from the same narrowing. The check box states are passed as nullable IsChecked values,
    ''' without .Value.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Product.Selector.Configuration),
                                                New Product.Selector.SpawnParameters With {.Main_ColourID = _cfg.Fields.ColourIDFilterComboBox.SelectedValue,
                                                                                           .Main_RegionID = _cfg.Fields.FilterRegionIDFilterComboBox.SelectedValue,
                                                                                           .Main_ProductVarietyID = _cfg.Fields.FilterVarietyIDFilterComboBox.SelectedValue,
                                                                                           .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
                                                                                           .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
                                                                                           .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
                                                                                           .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
                                                                                           .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
                                                                                           .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
                                                                                           .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
                                                                                           .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                                                                                           .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                                           .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                                                                                           .ProductID = Nothing})
        If result.Result <> DialogResult.Cancel Then
          ' Stores the product ID and shows ProductFullName as the selector text, both taken from
          ' the dialog's Fields.
          .ProductID = CType(result.Fields, Product.Selector.Fields).ProductID
          .ProductIDFilterSelector.Value = CType(result.Fields, Product.Selector.Fields).ProductFullName
        End If
      End With
    End Sub


    ''' <summary>
    ''' Change handler for the search text. Its steps recur in every filter handler below: gate the
    ''' Filter button, drop the cached grid data, hide stale results, then recompute state.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Filters_IsValid sets only the ModalPermissionType layer of the Filter button's
          ' permissions. An invalid combination disables the button and the Alt+F shortcut with
          ' it.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          ' With the cache cleared, GetState reports no grid data, so the RefreshState call at the
          ' end disables the export button.
          Grid_DATA.CacheItem = Nothing
          ' While the screen is still initialising, the Filter flag and the content panel are left
          ' alone. Afterwards, any change hides the results until Filter is pressed again.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          ' RefreshState runs last so that it sees the cache already cleared.
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the search text handler. Location is not among the values passed to the
    ''' product selector, and this handler leaves ProductID in place.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs when the client selector's text changes, whether typed or set from the dialog. The
    ''' chosen product is kept.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs when the product selector's text changes. It does not clear ProductID itself.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Changing the product type clears the chosen product and category, then reloads the category
    ''' list for the new type.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          ' A product chosen under the old type may not match the new one, so the product is
          ' cleared. Its selector button is re-enabled through the dependency permission layer.
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          ' The category is cleared before its list is replaced. This may run the category
          ' handler, which in turn clears the subcategory.
          .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
          ' SelectedValue is nullable. With no type selected, the else branch empties the category
          ' list instead of loading one.
          If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
            ' Loads categories filtered by the selected type, which is passed as the second
            ' argument with Nothing as the first. The result is kept in FILTER_PANEL_DATA.
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
            ' A failed load becomes a ScreenDataException built from the cache item. The Catch
            ' below turns it into an abort of the screen.
            If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
              Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
            End If
            ' The suppress flag is raised only for the duration of Initialize and lowered straight
            ' after it.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' Fills the combo box from the loaded data, using the category ID column as the value
            ' and the name column as the text.
            .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data,
                                                        QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID,
                                                        QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Once a list exists, the category combo box becomes usable.
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Else
            ' With no type, the category list is emptied and made read-only, so no category can be
            ' picked without a type.
            .ProductCategoryIDFilterComboBox.Clear()
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same cascade as the product type handler, one level down: it clears the product and
    ''' subcategory, then reloads subcategories for the chosen category.
    ''' </summary>
    Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
          If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
            ' This call takes the category ID as its first argument and Nothing as its second, the
            ' reverse of the category lookup above.
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
            If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
              Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
            End If
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data,
                                                           QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID,
                                                           QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Else
            ' With no category, the subcategory list is emptied and made read-only.
            .ProductSubCategoryIDFilterComboBox.Clear()
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The subcategory is the last level, so there is no list to reload. Only the chosen product is
    ''' cleared.
    ''' </summary>
    Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Organic is passed to the product selector as Main_IsOrganic, so a product chosen under the
    ''' old setting is cleared.
    ''' </summary>
    Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Biodynamic feeds Main_IsBiodynamic in the product selector, so the chosen product is cleared
    ''' here too.
    ''' </summary>
    Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Fine wine feeds Main_IsFineWine, so the chosen product is cleared.
    ''' </summary>
    Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sparkling feeds Main_IsSparkling, so the chosen product is cleared.
    ''' </summary>
    Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Vegetarian feeds Main_IsVegetarian, so the chosen product is cleared.
    ''' </summary>
    Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Vegan feeds Main_IsVegan, so the chosen product is cleared.
    ''' </summary>
    Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Producer feeds Main_ProducerID in the product selector, so the chosen product is cleared.
    ''' </summary>
    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Region feeds Main_RegionID, so the chosen product is cleared.
    ''' </summary>
    Public Sub FilterRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Variety feeds Main_ProductVarietyID, so the chosen product is cleared.
    ''' </summary>
    Public Sub FilterVarietyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Colour feeds Main_ColourID, so the chosen product is cleared.
    ''' </summary>
    Public Sub ColourIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Super filter on the sales order number. Example: with location 3 and non-zero stock checked,
    ''' typing "1" copies 3 and True into the lock fields, blanks and locks the filters. Typing "12"
    ''' finds the flag set and takes no new copy. Deleting back to empty writes 3 and True back and
    ''' unlocks the controls.
    ''' </summary>
    Public Sub SalesOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If

          'NO VALUE - DISABLE SUPERFILTER
          If .SalesOrderNoFilterTextBox.Value Is Nothing Then
            ' This branch is not guarded by the active flag, so it writes the lock values back
            ' whenever the box is empty, whether or not a copy was taken. After
            ' ResetSuperFilterValues, those values are Nothing and False.
            _isSalesOrderNoSuperFilterActive = False
            .DBSearchTextFilterTextBox.Value = _DBSearchTextLockValue
            .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
            .ClientID = _ClientIDLockValue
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
            .FilterVarietyIDFilterComboBox.SelectedValue = _FilterVarietyIDLockValue
            .ColourIDFilterComboBox.SelectedValue = _ColourIDLockValue
            .IsWWAgencyFilterCheckBox.IsChecked = _IsWWAgencyLockValue
            .IsNotWWAgencyFilterCheckBox.IsChecked = _IsNotWWAgencyLockValue
            .IsWooCommerceFilterCheckBox.IsChecked = _IsWooCommerceLockValue
            .IsNotWooCommerceFilterCheckBox.IsChecked = _IsNotWooCommerceLockValue
            .IsNonZeroStockFilterCheckBox.IsChecked = _IsNonZeroStockLockValue
            ' ProductID is restored last, as restoring the filters above runs their change
            ' handlers, which clear it.
            .ProductID = _ProductIDLockValue
            ' Lifts the super filter lock layer on each filter control. Other permission layers,
            ' such as Modal and Dependency, are left as they are.
            .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            ' The purchase order box is unlocked along with the rest, because switching this super
            ' filter on had locked it.
            .PurchaseOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNotWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled


            'ANY VALUE - ENABLE SUPERFILTER
          Else
            ' The copy is taken only on the first non-empty value. Later edits would otherwise
            ' copy the blanked controls over the real snapshot.
            If Not _isSalesOrderNoSuperFilterActive Then
              _isSalesOrderNoSuperFilterActive = True
              ' ProductID is copied from Fields before any filter is cleared. The change handlers
              ' for the lines below clear ProductID, so copying it later would capture Nothing.
              _DBSearchTextLockValue = .DBSearchTextFilterTextBox.Value
              _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
              _ClientIDLockValue = .ClientID
              _ProductIDLockValue = .ProductID
              _ProductTypeIDLockValue = .ProductTypeIDFilterComboBox.SelectedValue
              _ProductCategoryIDLockValue = .ProductCategoryIDFilterComboBox.SelectedValue
              _ProductSubCategoryIDLockValue = .ProductSubCategoryIDFilterComboBox.SelectedValue
              _IsOrganicLockValue = .IsOrganicFilterCheckBox.IsChecked.Value
              _IsBiodynamicLockValue = .IsBiodynamicFilterCheckBox.IsChecked.Value
              _IsFineWineLockValue = .IsFineWineFilterCheckBox.IsChecked.Value
              _IsSparklingLockValue = .IsSparklingFilterCheckBox.IsChecked.Value
              _IsVegetarianLockValue = .IsVegetarianFilterCheckBox.IsChecked.Value
              _IsVeganLockValue = .IsVeganFilterCheckBox.IsChecked.Value
              _ProducerIDLockValue = .ProducerIDFilterComboBox.SelectedValue
              _FilterRegionIDLockValue = .FilterRegionIDFilterComboBox.SelectedValue
              _FilterVarietyIDLockValue = .FilterVarietyIDFilterComboBox.SelectedValue
              _ColourIDLockValue = .ColourIDFilterComboBox.SelectedValue
              _IsWWAgencyLockValue = .IsWWAgencyFilterCheckBox.IsChecked.Value
              _IsNotWWAgencyLockValue = .IsNotWWAgencyFilterCheckBox.IsChecked.Value
              _IsWooCommerceLockValue = .IsWooCommerceFilterCheckBox.IsChecked.Value
              _IsNotWooCommerceLockValue = .IsNotWooCommerceFilterCheckBox.IsChecked.Value
              _IsNonZeroStockLockValue = .IsNonZeroStockFilterCheckBox.IsChecked.Value
              ' Blanks every other filter, so only the sales order number narrows the search.
              .DBSearchTextFilterTextBox.Value = Nothing
              .LocationIDFilterComboBox.SelectedValue = Nothing
              .ClientID = Nothing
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
              .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
              .ColourIDFilterComboBox.SelectedValue = Nothing
              ' The purchase order box is emptied and locked with the rest, so the two
              ' order-number super filters are not applied together.
              .PurchaseOrderNoFilterTextBox.Value = Nothing
              .IsWWAgencyFilterCheckBox.IsChecked = False
              .IsNotWWAgencyFilterCheckBox.IsChecked = False
              .IsWooCommerceFilterCheckBox.IsChecked = False
              .IsNotWooCommerceFilterCheckBox.IsChecked = False
              ' Non-zero stock is unchecked while the super filter is on, unlike the checked
              ' default set by Clear.
              .IsNonZeroStockFilterCheckBox.IsChecked = False
              ' Locks the filters through the super filter layer. The two selector buttons get
              ' Disabled, while the other controls get ReadOnly.
              .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Disabled
              .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Disabled
              .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .PurchaseOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNotWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
            End If
          End If

          ' ClientID and ProductID were changed directly above without touching the selector text.
          ' The display values are rebuilt from those IDs here.
          _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()
          _cfg.DataBinder.ProductIDFilterSelector_SetDisplayValue()
          ' The rest of the handler follows the common steps, and runs on both the restore path
          ' and the lock path.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Mirror of the sales order super filter for the purchase order number. It uses the same lock
    ''' fields, so the value last copied by either box is what gets restored.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If

          'NO VALUE - DISABLE SUPERFILTER
          If .PurchaseOrderNoFilterTextBox.Value Is Nothing Then
            ' As with the sales order box, the restore runs whenever the box is empty, without
            ' checking the active flag.
            _isPurchaseOrderNoSuperFilterActive = False
            .DBSearchTextFilterTextBox.Value = _DBSearchTextLockValue
            .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
            .ClientID = _ClientIDLockValue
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
            .FilterVarietyIDFilterComboBox.SelectedValue = _FilterVarietyIDLockValue
            .ColourIDFilterComboBox.SelectedValue = _ColourIDLockValue
            .IsWWAgencyFilterCheckBox.IsChecked = _IsWWAgencyLockValue
            .IsNotWWAgencyFilterCheckBox.IsChecked = _IsNotWWAgencyLockValue
            .IsWooCommerceFilterCheckBox.IsChecked = _IsWooCommerceLockValue
            .IsNotWooCommerceFilterCheckBox.IsChecked = _IsNotWooCommerceLockValue
            .IsNonZeroStockFilterCheckBox.IsChecked = _IsNonZeroStockLockValue
            ' ProductID is restored last, as restoring the filters above runs their change
            ' handlers, which clear it.
            .ProductID = _ProductIDLockValue
            ' Unlocks the filter controls, including the sales order box that this super filter
            ' had locked.
            .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            ' The sales order box is unlocked here in place of the purchase order box.
            .SalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNotWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
            .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled


            'ANY VALUE - ENABLE SUPERFILTER
          Else
            ' The copy is taken only on the first non-empty value, so later keystrokes cannot
            ' overwrite the snapshot with blank values.
            If Not _isPurchaseOrderNoSuperFilterActive Then
              _isPurchaseOrderNoSuperFilterActive = True
              ' The copy is taken before the clearing below. This ordering matters most for
              ' ProductID, which the other handlers clear.
              _DBSearchTextLockValue = .DBSearchTextFilterTextBox.Value
              _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
              _ClientIDLockValue = .ClientID
              _ProductIDLockValue = .ProductID
              _ProductTypeIDLockValue = .ProductTypeIDFilterComboBox.SelectedValue
              _ProductCategoryIDLockValue = .ProductCategoryIDFilterComboBox.SelectedValue
              _ProductSubCategoryIDLockValue = .ProductSubCategoryIDFilterComboBox.SelectedValue
              _IsOrganicLockValue = .IsOrganicFilterCheckBox.IsChecked.Value
              _IsBiodynamicLockValue = .IsBiodynamicFilterCheckBox.IsChecked.Value
              _IsFineWineLockValue = .IsFineWineFilterCheckBox.IsChecked.Value
              _IsSparklingLockValue = .IsSparklingFilterCheckBox.IsChecked.Value
              _IsVegetarianLockValue = .IsVegetarianFilterCheckBox.IsChecked.Value
              _IsVeganLockValue = .IsVeganFilterCheckBox.IsChecked.Value
              _ProducerIDLockValue = .ProducerIDFilterComboBox.SelectedValue
              _FilterRegionIDLockValue = .FilterRegionIDFilterComboBox.SelectedValue
              _FilterVarietyIDLockValue = .FilterVarietyIDFilterComboBox.SelectedValue
              _ColourIDLockValue = .ColourIDFilterComboBox.SelectedValue
              _IsWWAgencyLockValue = .IsWWAgencyFilterCheckBox.IsChecked.Value
              _IsNotWWAgencyLockValue = .IsNotWWAgencyFilterCheckBox.IsChecked.Value
              _IsWooCommerceLockValue = .IsWooCommerceFilterCheckBox.IsChecked.Value
              _IsNotWooCommerceLockValue = .IsNotWooCommerceFilterCheckBox.IsChecked.Value
              _IsNonZeroStockLockValue = .IsNonZeroStockFilterCheckBox.IsChecked.Value
              .DBSearchTextFilterTextBox.Value = Nothing
              .LocationIDFilterComboBox.SelectedValue = Nothing
              .ClientID = Nothing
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
              .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
              .ColourIDFilterComboBox.SelectedValue = Nothing
              ' The sales order box is emptied so that only the purchase order number remains as a
              ' filter.
              .SalesOrderNoFilterTextBox.Value = Nothing
              .IsWWAgencyFilterCheckBox.IsChecked = False
              .IsNotWWAgencyFilterCheckBox.IsChecked = False
              .IsWooCommerceFilterCheckBox.IsChecked = False
              .IsNotWooCommerceFilterCheckBox.IsChecked = False
              .IsNonZeroStockFilterCheckBox.IsChecked = False
              ' Selector buttons are Disabled and the other controls ReadOnly, the same as in the
              ' sales order lock.
              .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Disabled
              .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Disabled
              .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .SalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNotWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
              .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
            End If
          End If

          ' Rebuilds the selector text from the restored or cleared ClientID and ProductID.
          _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()
          _cfg.DataBinder.ProductIDFilterSelector_SetDisplayValue()

          ' Then the common steps: drop the cache, hide stale results, and recompute state.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Non-zero stock is not passed to the product selector, so this handler keeps the chosen
    ''' product.
    ''' </summary>
    Public Sub IsNonZeroStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The agency check box is independent of its "not" counterpart. Nothing here unchecks the
    ''' other one, so Filters_IsValid decides whether the pair is acceptable.
    ''' </summary>
    Public Sub IsWWAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Counterpart of the agency handler. It is checked by default after Clear.
    ''' </summary>
    Public Sub IsNotWWAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same common steps. The chosen product is kept, because this setting is not passed to the
    ''' product selector.
    ''' </summary>
    Public Sub IsWooCommerceFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Counterpart of the WooCommerce handler, with the same steps and no product reset.
    ''' </summary>
    Public Sub IsNotWooCommerceFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub


    ''' <summary>
    ''' Range check when focus leaves the box. Example: if MinValue were 1 and 0 were entered, the
    ''' message would show and the box would be emptied. Emptying it can release the super filter
    ''' through the TextChanged handler.
    ''' </summary>
    Public Sub SalesOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
           .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
          ' The run of "#" placeholders prints the bound as a whole number with no group
          ' separators, so 99999 shows as "99999". A bound of zero would print as an empty string
          ' under this format.
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Sales Order No' cannot be less than {.SalesOrderNoFilterTextBox.MinValue:#################}", False)
          .SalesOrderNoFilterTextBox.Value = Nothing
        End If
        ' The value is tested for Nothing again, because the lower-bound check above may have just
        ' cleared it.
        If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
           .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Sales Order No' cannot be greater than {.SalesOrderNoFilterTextBox.MaxValue:#################}", False)
          .SalesOrderNoFilterTextBox.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' The same range check for the purchase order number, against that box's own MinValue and
    ''' MaxValue.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
           .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Purchase Order No' cannot be less than {.PurchaseOrderNoFilterTextBox.MinValue:#################}", False)
          .PurchaseOrderNoFilterTextBox.Value = Nothing
        End If
        If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
           .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Purchase Order No' cannot be greater than {.PurchaseOrderNoFilterTextBox.MaxValue:#################}", False)
          .PurchaseOrderNoFilterTextBox.Value = Nothing
        End If
      End With
    End Sub

#Region "SUPER FILTER Methods"

    ''' <summary>
    ''' Forgets any super filter copy and switches off both active flags, so the next order number
    ''' entered takes a fresh copy. Clear runs it before emptying the order-number boxes.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()
      'Reset so SearchDB can be active against a new value
      With _cfg.Fields
        ' Both flags are reset together, since the two super filters share the lock fields.
        _isSalesOrderNoSuperFilterActive = False
        _isPurchaseOrderNoSuperFilterActive = False
        _DBSearchTextLockValue = Nothing
        _LocationIDLockValue = Nothing
        _ClientIDLockValue = Nothing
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
        _FilterVarietyIDLockValue = Nothing
        _ColourIDLockValue = Nothing
        _IsWWAgencyLockValue = False
        _IsNotWWAgencyLockValue = False
        _IsWooCommerceLockValue = False
        _IsNotWooCommerceLockValue = False
        _IsNonZeroStockLockValue = False

        ' Lifts the super filter lock layer from every filter control, so nothing stays read-only
        ' after a reset.
        .DBSearchTextFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProductIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProductIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProductTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProductCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsOrganicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsBiodynamicFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsFineWineFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsSparklingFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsVegetarianFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsVeganFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ProducerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .FilterRegionIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .FilterVarietyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .ColourIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsNotWooCommerceFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
        .IsNonZeroStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
      End With
    End Sub

#End Region


#Region "GetState"

    ''' <summary>
    ''' State is derived only from the grid cache. It reports no grid data when the cache item is
    ''' Nothing or its Data counts as empty under GeneralHelpers.IsEmpty.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
      End With
    End Function

    ''' <summary>
    ''' Recomputes the state and reapplies the state-driven permissions. Each filter handler calls
    ''' it last.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          ' The grid tab's state layer is reset and then applied further down without any change
          ' in between.
          .GridTab.ControlPermissions.ResetState()

          'ExportReportButton
          .ExportReportButton.ControlPermissions.ResetState()
          ' ResetState runs first, so the export button only stays disabled while there is still
          ' no grid data.
          If _currentState.HasNoGridData Then
            .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          End If
          ' Combines the permission layers and applies the result to the button.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .GridTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex1 As ScreenDataException
        _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the summary table through a stored procedure, then refreshes the screen, and
    ''' returns whether the procedure succeeded.
    ''' </summary>
    Friend Function RefreshClientStock() As Boolean
      With _cfg.Fields
        Dim pr As QUAVIRA.Common.DAL.Framework.ProcResult
        Dim success As Boolean = True
        'Updates BondedStockSaleSummary Table
        pr = RENNONOR.DataLayer.BondedStockSaleSummary_Populate.Execute()
        ' On failure, the result is set to False and the user sees the procedure's message.
        If Not pr.Success Then
          success = False
          ' Only errors other than validation errors are written to the screen log. Validation
          ' failures are shown to the user and not logged.
          If pr.IsNotValidation Then
            MainForm.LogScreenProcResultError(pr)
          End If
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' The screen is refreshed whether or not the procedure succeeded.
        _cfg.Refresh()

        Return success
      End With
    End Function

  End Class

End Namespace
