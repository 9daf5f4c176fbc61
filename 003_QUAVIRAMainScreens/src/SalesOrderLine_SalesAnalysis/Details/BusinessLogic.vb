' Runs the filter panel, grid tabs, grid row buttons and export buttons of a sales-analysis
' details screen. It reaches every control, the data binder and the abort flag through the
' Configuration given to the constructor. Each filter-change handler re-evaluates whether Filter
' may be enabled, drops both grid caches, clears IsFilterButtonClicked once the screen is
' initialised, and ends with RefreshState, which rebuilds the State and the export and tab
' permissions. Data reloads later, when FilterButton_Click or ClearFilterButton_Click calls
' _cfg.Refresh or a tab handler finds its grid cache invalid. KeyDown, RefreshState and the
' filter-change handlers route exceptions to SetAbortAndClose and check the abort flag in Finally.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.Product.Selector
Imports QUAVIRA.Main.Screens.Supplier.Selector

Namespace SalesOrderLine_SalesAnalysis.Details
    ''' <summary>
    ''' Holds no data of its own beyond the configuration reference and the last computed State. The
    ''' caches it clears and tests (Grid_DATA, SalesAnalysis_EmailAddressGrid_DATA,
    ''' FILTER_PANEL_DATA) are reached by unqualified name rather than through _cfg, so every method
    ''' that edits a filter works on the same caches.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once by the constructor. Every handler reads controls through _cfg.Fields and calls
        ''' Refresh, DataBinder, SetAbortAndClose and the filter-panel helpers on this object, so
        ''' all methods act on one screen instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, which replaces it with a new State from GetState; it stays
        ''' Nothing until RefreshState has run once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Read-only view of the state computed by the last RefreshState. Callers in the same
        ''' assembly get Nothing before that first call, so they must not assume a value during
        ''' screen start-up.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            ' Only stores the reference; nothing is loaded or wired here. The configuration must
            ' already expose its Fields, DataBinder and CustomMethods by the time any handler
            ' below is invoked.
            _cfg = config
        End Sub

        '''<summary>
        ''' Called when the selected tab page is changed. Can be used to autosave any necessary changes
        '''</summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The whole reaction to a tab switch is a call to _cfg.Refresh. Sender and e are
            ' ignored, and the trailing Return ends the method where it would end anyway.
            _cfg.Refresh()
            Return
        End Sub

        ''' <summary>
        ''' The export itself lives in _cfg.CustomMethods. This handler only stores the returned
        ''' result on _cfg.CustomMethodResult, where it stays after the call, and shows UserMessage
        ''' when HasMessage is True. A thrown exception is logged with this method's name and the
        ''' method returns without any message box, so the user sees no message when the custom
        ''' method fails.
        ''' </summary>
        Public Sub ExportSalesAnalysisButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' The custom method receives this handler's sender and e unchanged.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesAnalysisButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ExportSalesAnalysisButton_Click")
                    Return
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Builds the Excel email-list report straight from the live filter controls, not from
        ''' cached grid rows. The export therefore reflects whatever the panel shows now, even if
        ''' Filter has not been pressed since the last edit. The client, product and supplier
        ''' filters pass the stored IDs set by the selector dialogs, not the selector text.
        ''' </summary>
        Public Sub ExportEmailListButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' Forty positional arguments whose order must match the Report constructor.
                    ' They follow the same sequence ClearFilterButton_Click uses to reset the
                    ' filters, so a new filter must be added to this call, to the reset list and
                    ' to the constructor together. CStr turns the search box's Value into a
                    ' String.
                    Dim eReport = New Common.Reports.SalesAnalysisEmailList.Excel.Report(
                        .DateFromFilterDatePicker.Value,
                        .DateToFilterDatePicker.Value,
                        CStr(.DBSearchTextFilterTextBox.Value),
                        .ClientID,
                        .ClientPriceGroupIDFilterComboBox.SelectedValue,
                        .FilterSaleLocationIDFilterComboBox.SelectedValue,
                        .DispatchLocationIDFilterComboBox.SelectedValue,
                        .IsTilburyDispatchFilterCheckBox.IsChecked.Value,
                        .ClientTypeIDFilterComboBox.SelectedValue,
                        .DeliveryMethodIDFilterComboBox.SelectedValue,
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
                        .ProductTagIDFilterComboBox.SelectedValue,
                        .RegionIDFilterComboBox.SelectedValue,
                        .ProducerIDFilterComboBox.SelectedValue,
                        .SupplierID,
                        .IsAgencyFilterCheckBox.IsChecked.Value,
                        .IsVindiesFilterCheckBox.IsChecked.Value,
                        .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value,
                        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
                        .StockTypeIDFilterComboBox.SelectedValue,
                        .VarietyIDFilterComboBox.SelectedValue,
                        .ColourIDFilterComboBox.SelectedValue,
                        .MinProductStrengthFilterTextBox.Value,
                        .MaxProductStrengthFilterTextBox.Value,
                        .FilterOrderStatusIDFilterComboBox.SelectedValue,
                        .AccountManagerUIDFilterComboBox.SelectedValue,
                        .SaleByUIDFilterComboBox.SelectedValue,
                        .PaymentMethodIDFilterComboBox.SelectedValue,
                        .IsNotDeliveryFilterCheckBox.IsChecked.Value,
                        .IsDeliveryFilterCheckBox.IsChecked.Value,
                        .IsCreditFilterCheckBox.IsChecked.Value)

                    ' OpenAsExcel reports failure by returning False rather than by throwing, and
                    ' its ErrorMessage is then shown; on success nothing more happens here.
                    Dim eReportHelper = New CloudStreet.Reporting.Helpers.ReportHelper(eReport)
                    If Not eReportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(eReportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    ' CacheItemException is listed before the general Exception because VB takes
                    ' the first Catch whose type matches. Swapping them would send cache failures
                    ' to the generic handler and lose the UserErrorMessage shown next.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ExportEmailListButton_Click")
                    ' Shows the exception's UserErrorMessage rather than its Message, unlike the
                    ' general Catch below, which prefixes ex.Message with a fixed sentence.
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Return
                Catch ex As Exception
                    ' Any other failure is logged and its message is shown before the method returns.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ExportEmailListButton_Click")
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Return
                End Try
            End With
        End Sub

        '''<summary>
        ''' Called when a key is pressed
        '''</summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Returns as soon as one shortcut matches, so at most one action runs per key press
            ' and unmatched keys do nothing. The Finally block still executes on each of those
            ' early Returns, so the abort flag is checked on every path, not only after an
            ' exception.
            Try
                With _cfg
                    ' If F11 then do NOTHING (no refresh or navigation should occur)
                    If e.KeyCode = Keys.F11 Then
                        ' F11 is tested first, so any key press whose KeyCode is F11 ends here
                        ' whatever modifier is held.
                        Return
                    End If

                    'Exit If with keydown
                    If e.Alt And e.KeyCode = Keys.C Then
                        ' VB gives = a higher precedence than And, so this test reads e.Alt And
                        ' (e.KeyCode = Keys.C); Alt+C leaves without any action.
                        Return
                    End If

                    'Expand/collapse filter panel with F4
                    If e.KeyCode = Keys.F4 Then
                        ' The expanded filter panel's column width decides the direction. Width 0
                        ' counts as collapsed and highlights the expand button; any other width
                        ' highlights the collapse button.
                        If app.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If

                    'Filter panel keyboard shortcuts
                    'ALT+F  Filter
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F acts only when the Filter button's CurrentPermissionType is
                        ' Enabled. Focus moves to the button first, then the click handler runs
                        ' directly with Nothing for sender and e, which FilterButton_Click never
                        ' reads. When the button is not enabled the method still returns without
                        ' trying later shortcuts.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                    'ALT+L  Clear
                    If e.Alt And e.KeyCode = Keys.L Then
                        ' Same pattern as Alt+F for the Clear button: permission check, focus,
                        ' then a direct call whose Nothing arguments ClearFilterButton_Click does
                        ' not read.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and all of them are forwarded; its Message goes in the second slot and
                ' Nothing in the third.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is passed as the exception object itself under
                ' ErrorTypes.Exception, with no message text.
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "KeyDown")
            End Try
        End Sub

        '''<summary>
        ''' Called when the Grid tab is selected
        '''</summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            ' Initialise runs only while the grid reports it is not initialised, so later visits
            ' to the tab skip it.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' Reloads when the screen is not yet initialised, or the grid is dirty, or the cached
            ' data is not valid. Example: screen initialised, grid not dirty and Grid_DATA valid
            ' give Not(True AndAlso True) = False and Not True = False, so nothing reloads. If
            ' Grid_DATA.IsValid turns False, the second operand is True and the grid reloads
            ' whatever the other flags say.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' The dependency permission is set to Enabled only after a reload, so a grid shown
                ' straight from a still-valid cache keeps whatever dependency permission it
                ' already had.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        '''<summary>
        ''' Called when the Sales Analysis_EmailAddress tab is selected
        '''</summary>
        Public Sub RefreshGrids_SalesAnalysis_EmailAddressTab(ByVal sender As Object, ByVal e As EventArgs)
            ' Same lazy initialisation as the Grid tab, applied to the email-address grid, which
            ' has its own IsInitialised flag.
            If Not _cfg.Fields.SalesAnalysis_EmailAddressGrid.IsInitialised Then
                _cfg.Fields.SalesAnalysis_EmailAddressGrid.Initialise()
            End If
            ' Uses this grid's own IsDirty and SalesAnalysis_EmailAddressGrid_DATA.IsValid. The
            ' two tabs therefore decide their reloads independently, even though every filter edit
            ' clears both caches.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.SalesAnalysis_EmailAddressGrid.IsDirty) OrElse Not SalesAnalysis_EmailAddressGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_SalesAnalysis_EmailAddressGrid()
                _cfg.Fields.SalesAnalysis_EmailAddressGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        '''<summary>
        ''' Handles the click event of any buttons in the grid
        '''</summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Dispatches on the button name string, and a name matching no Case falls out of the
            ' Select with no effect. Each case first returns when the row's ID column is Nothing,
            ' then reads another column of the row to fill the target screen's spawn parameters.
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITSALESORDERBUTTON" 'Edit SalesOrder button in Grid was clicked
                        ' Rows without an ID value do nothing. The sales order case opens a
                        ' separate screen through OpenScreen with the row's SalesOrderID and takes
                        ' no result back, so this grid is not refreshed afterwards.
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters
                        eSpawnParameters.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
                        app.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), eSpawnParameters)

                    ' The gift voucher, duty-paid, bonded and broking cases all pass the row's
                    ' SalesOrderLineID and differ only in which editor dialog they open; the
                    ' credit line case reads a different key column.
                    Case "GRID_EDITSALESORDERLINE_GIFTVOUCHERBUTTON" 'Edit SalesOrderLine_GiftVoucher button in Grid was clicked
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eScreenResult As ScreenResult
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrderLine_GiftVoucher.Editor.SpawnParameters
                        eSpawnParameters.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                        eScreenResult = app.MainForm.OpenDialog(GetType(SalesOrderLine_GiftVoucher.Editor.Configuration), eSpawnParameters)
                        ' Refreshes when the dialog closed with any result other than Cancel, or
                        ' when it reports HasRowVersionValidation even after Cancel. Example: OK
                        ' gives a refresh; Cancel with HasRowVersionValidation False gives none;
                        ' Cancel with it True still refreshes.
                        If eScreenResult.Result <> DialogResult.Cancel OrElse eScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    Case "GRID_EDITSALESORDERCREDITLINEBUTTON" 'Edit SalesOrderCreditLine button in Grid was clicked
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eScreenResult As ScreenResult
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrderCreditLine.Editor.SpawnParameters
                        ' Reads SalesOrderCreditLineID rather than SalesOrderLineID, so the
                        ' credit-line editor receives the credit line key from the row.
                        eSpawnParameters.SalesOrderCreditLineID = row.Value(Fields.Grid_Columns.SalesOrderCreditLineID)
                        eScreenResult = app.MainForm.OpenDialog(GetType(SalesOrderCreditLine.Editor.Configuration), eSpawnParameters)
                        ' Same refresh rule as the gift voucher case: refresh unless the result is
                        ' Cancel with no row-version validation reported.
                        If eScreenResult.Result <> DialogResult.Cancel OrElse eScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    Case "GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON" 'Edit SalesOrderLine_DutyPaid button in Grid was clicked
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eScreenResult As ScreenResult
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrderLine_DutyPaid.Editor.SpawnParameters
                        ' Duty-paid lines are opened by SalesOrderLineID, the same column the gift
                        ' voucher case reads.
                        eSpawnParameters.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                        eScreenResult = app.MainForm.OpenDialog(GetType(SalesOrderLine_DutyPaid.Editor.Configuration), eSpawnParameters)
                        If eScreenResult.Result <> DialogResult.Cancel OrElse eScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    Case "GRID_EDITSALESORDERLINE_BONDEDBUTTON" 'Edit SalesOrderLine_Bonded button in Grid was clicked
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eScreenResult As ScreenResult
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrderLine_Bonded.Editor.SpawnParameters
                        ' Bonded lines use SalesOrderLineID and the same refresh rule as the other
                        ' line editors.
                        eSpawnParameters.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                        eScreenResult = app.MainForm.OpenDialog(GetType(SalesOrderLine_Bonded.Editor.Configuration), eSpawnParameters)
                        If eScreenResult.Result <> DialogResult.Cancel OrElse eScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    Case "GRID_EDITSALESORDERLINE_BROKINGBUTTON" 'Edit SalesOrderLine_Broking button in Grid was clicked
                        If IsNothing(row.Value(Fields.Grid_Columns.ID)) Then Return
                        Dim eScreenResult As ScreenResult
                        Dim eSpawnParameters = New QUAVIRA.Main.Screens.SalesOrderLine_Broking.Editor.SpawnParameters
                        ' Broking lines follow the identical pattern. Adding another line editor
                        ' means a new Case with its button name, spawn parameter type and
                        ' configuration type.
                        eSpawnParameters.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                        eScreenResult = app.MainForm.OpenDialog(GetType(SalesOrderLine_Broking.Editor.Configuration), eSpawnParameters)
                        If eScreenResult.Result <> DialogResult.Cancel OrElse eScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select
            End With
        End Sub

        '''<summary>
        ''' Handles the Filter Panel's Filter button
        '''</summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Validation errors are gathered in a list and joined with vbNewLine, so any further
            ' checks added here appear together in one message box. When an error exists, the
            ' caches are left as they are and nothing reloads.
            With _cfg.Fields
                Dim sErrorMessages As New List(Of String)
                ' Example: a From date one day later than To makes From > To True, so the message
                ' is added and Filter stops. Equal dates pass, which is the state
                ' ClearFilterButton_Click leaves.
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then sErrorMessages.Add("'From Date' cannot be after 'To Date'")
                If sErrorMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, sErrorMessages))
                Else

                    'Invalidate the cache and re-initialise
                    Grid_DATA.CacheItem = Nothing
                    ' Both grid caches are dropped and IsFilterButtonClicked is set True before
                    ' Refresh runs, so Refresh sees the new flag and empty caches rather than
                    ' those of the previous filter.
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()

                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the Filter Panel's Clear button
        '''</summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Resets in a fixed order: caches and SpawnParameters first, then every filter control
            ' to its default, and only then the flag and Refresh, so the reload reads the defaults
            ' rather than the old values.
            With _cfg.Fields

                'Invalidate the grid caches and the SpawnParameters
                Grid_DATA.CacheItem = Nothing
                SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters replaces the one the screen holds, discarding whatever
                ' values it carried.
                _cfg.SpawnParameters = New SpawnParameters

                'Set default values for filters
                .DateFromFilterDatePicker.Value = RENNONOR.SysDate
                ' Both dates take RENNONOR.SysDate, so the cleared range is a single day. From
                ' equals To, which passes the From-after-To check in FilterButton_Click.
                .DateToFilterDatePicker.Value = RENNONOR.SysDate
                .DBSearchTextFilterTextBox.Value = Nothing
                ' ClientID, the value passed to the export, and the selector's displayed text are
                ' held separately. Both are cleared so the name on screen and the ID in force
                ' cannot disagree.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
                ' This combo is reset to the fixed value -1 instead of Nothing, unlike most combos
                ' cleared here.
                .FilterSaleLocationIDFilterComboBox.SelectedValue = CType(-1, System.Nullable(Of Integer))
                .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
                .IsTilburyDispatchFilterCheckBox.IsChecked = False
                .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                .DeliveryMethodIDFilterComboBox.SelectedValue = Nothing
                ' As with the client, ProductID and the product selector text are cleared
                ' together.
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
                .ProductTagIDFilterComboBox.SelectedValue = Nothing
                .RegionIDFilterComboBox.SelectedValue = Nothing
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                ' SupplierID and its selector text are cleared together for the same reason.
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                .IsAgencyFilterCheckBox.IsChecked = False
                .IsVindiesFilterCheckBox.IsChecked = False
                .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                .VarietyIDFilterComboBox.SelectedValue = Nothing
                .ColourIDFilterComboBox.SelectedValue = Nothing
                .MinProductStrengthFilterTextBox.Value = Nothing
                .MaxProductStrengthFilterTextBox.Value = Nothing
                ' The order status combo is reset to the fixed value -2 rather than Nothing.
                .FilterOrderStatusIDFilterComboBox.SelectedValue = CType(-2, System.Nullable(Of Integer))
                .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                .SaleByUIDFilterComboBox.SelectedValue = Nothing
                .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                ' IsNotDelivery is the one checkbox the reset leaves checked; every other checkbox
                ' here is set to False.
                .IsNotDeliveryFilterCheckBox.IsChecked = True
                .IsDeliveryFilterCheckBox.IsChecked = False
                .IsCreditFilterCheckBox.IsChecked = False

                'Re-initialise
                _cfg.IsFilterButtonClicked = False
                ' IsFilterButtonClicked goes back to False, the opposite of what
                ' FilterButton_Click sets, before the same Refresh call.
                _cfg.Refresh()

            End With
        End Sub

        '''<summary>
        ''' Handles the clicking of the "Collapse Filter Panel" button
        '''</summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Collapses through the main form, passing whether content is showing. It then moves
            ' focus by asking SelectNextControl for the control after the first child of the
            ' content panel, which is found by its id and cast to TableLayoutPanel.
            app.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
        End Sub

        '''<summary>
        ''' Handles the clicking of the "Expand Filter Panel" button
        '''</summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Expands through the main form and puts focus on the first filter control.
            app.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        '''<summary>
        ''' Handles the spawning of the search screen
        '''</summary>
        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Opens the client search dialog with ClientID Nothing rather than the current
                ' filter's ID. On any result other than Cancel, the dialog's Fields are cast to
                ' the client selector's Fields type, the ID is stored for filtering and export,
                ' and ClientName becomes the selector text.
                Dim eScreenResult = app.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration), New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters With {
                    .ClientID = Nothing
                    })
                If eScreenResult.Result <> DialogResult.Cancel Then
                    Dim eFields = CType(eScreenResult.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields)
                    .ClientID = eFields.ClientID
                    .ClientIDFilterSelector.Value = eFields.ClientName
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the spawning of the search screen
        '''</summary>
        Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' The product dialog receives the panel's current product filters (colour, agency,
                ' biodynamic, fine wine, organic, sparkling, vegan, vegetarian, Vindies, producer,
                ' category, sub-category, type, region and variety) as its Main_ parameters, with
                ' ProductID Nothing. Each change handler below that clears ProductID belongs to
                ' one of these filters, which keeps a chosen product in line with the criteria it
                ' was picked under.
                Dim eScreenResult = app.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration), New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {
                    .Main_ColourID = _cfg.Fields.ColourIDFilterComboBox.SelectedValue,
                    .Main_IsAgency = _cfg.Fields.IsAgencyFilterCheckBox.IsChecked,
                    .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
                    .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
                    .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
                    .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
                    .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
                    .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
                    .Main_IsVindies = _cfg.Fields.IsVindiesFilterCheckBox.IsChecked,
                    .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
                    .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                    .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
                    .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                    .Main_RegionID = _cfg.Fields.RegionIDFilterComboBox.SelectedValue,
                    .Main_ProductVarietyID = _cfg.Fields.VarietyIDFilterComboBox.SelectedValue,
                    .ProductID = Nothing
                    })
                If eScreenResult.Result <> DialogResult.Cancel Then
                    ' On a non-Cancel result, ProductID is taken from the dialog and
                    ' ProductFullName becomes the displayed text.
                    Dim eFields = CType(eScreenResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields)
                    .ProductID = eFields.ProductID
                    .ProductIDFilterSelector.Value = eFields.ProductFullName
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the spawning of the search screen
        '''</summary>
        Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Supplier search mirrors the client one: it opens with SupplierID Nothing, and on
                ' a non-Cancel result SupplierID and SupplierName are copied back.
                Dim eScreenResult = app.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Supplier.Selector.Configuration), New QUAVIRA.Main.Screens.Supplier.Selector.SpawnParameters With {
                    .SupplierID = Nothing
                    })
                If eScreenResult.Result <> DialogResult.Cancel Then
                    Dim eFields = CType(eScreenResult.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields)
                    .SupplierID = eFields.SupplierID
                    .SupplierIDFilterSelector.Value = eFields.SupplierName
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Like each filter-change handler below, this one loads no data itself. It
            ' re-evaluates the Filter button, drops both grid caches and refreshes the state,
            ' leaving the reload to an explicit Filter or a tab refresh.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' Filters_IsValid on the data binder decides the Filter button's
                        ' ModalPermissionType after each edit; FilterButton_Click still repeats
                        ' its own From/To comparison when it runs.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    ' The flag and panel changes apply only once the screen is initialised, so
                    ' values set while the screen loads do not reset IsFilterButtonClicked.
                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' Called after the caches are cleared, so GetState finds both of them Nothing
                    ' and builds the State with hasDatasetError True.
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException from any step above is forwarded with its details; the
                ' Finally block then raises ScreenCriticalError if the abort flag is set.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Mirrors the From date handler. The two dates also feed the From-after-To check in
            ' FilterButton_Click and are bounded separately by their Leave handlers.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Runs on text changes of the search box; each change re-evaluates the Filter button,
            ' clears both caches and rebuilds the state. The text reaches the export as CStr of
            ' the box's Value.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    ' Editing the search text after start-up therefore resets
                    ' IsFilterButtonClicked and calls SetContentPanelVisibility(False).
                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Reacts to the client selector's text, which ClientIDFilterSelector_Button_Click sets
            ' to the chosen ClientName. ClientID itself is not touched here; the stored ID and the
            ' shown name are kept in step only by the dialog handler and the Clear button.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ClientIDFilterSelector_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ClientPriceGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Standard filter-change pattern for the client price group combo. No other filter in
            ' this class depends on it, so only the button permission, the caches and the state
            ' are updated.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ClientPriceGroupIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub FilterSaleLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same pattern for the sale location combo, which ClearFilterButton_Click resets to -1
            ' rather than Nothing.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "FilterSaleLocationIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub DispatchLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Dispatch location combo handler; like the sale location one, it leaves ProductID and
            ' the product selector untouched.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "DispatchLocationIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsTilburyDispatchFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Checkbox handler for the Tilbury dispatch filter; its checked value is passed to the
            ' email-list report next to the dispatch location combo.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsTilburyDispatchFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Client type combo handler. Client filters do not clear the product choice; only the
            ' product-attribute handlers do.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ClientTypeIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub DeliveryMethodIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Delivery method combo handler; it does not change the IsDelivery or IsNotDelivery
            ' checkboxes.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "DeliveryMethodIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Reacts to the product selector text, which ProductIDFilterSelector_Button_Click sets
            ' or the product-attribute handlers clear. It does not clear ProductID itself, so a
            ' change of text here never discards a chosen product.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProductIDFilterSelector_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' A product type change invalidates the chosen product and the category list.
            ' ProductID and its text are cleared, the product search button is enabled and the
            ' category selection is dropped. The category combo is then reloaded for the new type,
            ' or emptied and made read-only when no type is chosen.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Cleared before the category list is rebuilt, so a product picked under the
                    ' old type is not exported together with the new type filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Categories are fetched for the selected type (first argument Nothing,
                        ' type ID second) and kept in FILTER_PANEL_DATA. A failed result becomes a
                        ' ScreenDataException, which the Catch below turns into an abort of the
                        ' screen.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)

                        ' Initialise Filter, ensuring we do not trigger unwanted events
                        WFSV.IsSuppressEvents = True
                        ' Initialize binds the combo to the fetched rows, with the category ID
                        ' field as value and the name field as text. IsSuppressEvents is True only
                        ' around this call.
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        WFSV.IsSuppressEvents = False
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no type selected, the category combo is emptied and set ReadOnly,
                        ' so a category cannot be chosen without a type.
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' RefreshState runs after the combo reload, so an exception from the category
                    ' fetch reaches the Catch before the state is rebuilt.
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Second level of the type, category and sub-category cascade. It clears the product
            ' choice and the sub-category selection, then reloads sub-categories for the chosen
            ' category, or empties and locks the sub-category combo.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Same product reset as the type handler.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' The sub-category selection is dropped before the reload, so a sub-category
                    ' from another category does not stay selected.
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Sub-categories are fetched with the category ID in the first argument
                        ' and Nothing second, the reverse layout of the category fetch. A failed
                        ' result aborts the screen through ScreenDataException.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)

                        ' Initialise Filter, ensuring we do not trigger unwanted events
                        WFSV.IsSuppressEvents = True
                        ' Bound with the sub-category ID and name fields, under the same event
                        ' suppression as the category combo.
                        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                        WFSV.IsSuppressEvents = False
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no category selected, the sub-category combo is emptied and set
                        ' ReadOnly.
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProductCategoryIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Last level of the cascade. No further combo depends on it, so it only clears the
            ' product choice and re-enables the product search before the common steps.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' ProductID and the selector text are cleared together and the search button's
                    ' dependency permission is set to Enabled, the same three steps each
                    ' product-attribute handler takes.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProductSubCategoryIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Organic checkbox handler. The checkbox is one of the Main_ parameters sent to the
            ' product search, so toggling it clears any chosen product before the common steps.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsOrganicFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Biodynamic checkbox: same product reset and common steps as the organic one.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsBiodynamicFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Fine wine checkbox: clears the chosen product because the product search is filtered
            ' by this flag as well.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsFineWineFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Sparkling checkbox: product reset, then Filter button permission, caches and state
            ' as elsewhere.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsSparklingFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Vegetarian checkbox: body identical to the other product-attribute checkboxes.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsVegetarianFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Vegan checkbox: identical body. Vegetarian and vegan are independent flags here, and
            ' toggling one does not change the other.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsVeganFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Product tag combo: it is not passed to the product search dialog and does not clear
            ' ProductID.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProductTagIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub RegionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Region combo: it is sent to the product search as Main_RegionID, so a region change
            ' clears the chosen product.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "RegionIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Producer combo: same product reset as region, matching Main_ProducerID in the
            ' product search.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ProducerIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Reacts to the supplier selector text written by
            ' SupplierIDFilterSelector_Button_Click; SupplierID is left as it is and the product
            ' choice is unaffected.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "SupplierIDFilterSelector_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Stock type combo: plain filter-change pattern with no product reset, since stock
            ' type is not among the product search parameters.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "StockTypeIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub VarietyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Variety combo: passed to the product search as Main_ProductVarietyID, hence the
            ' product reset.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "VarietyIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub ColourIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Colour combo: sent as Main_ColourID, hence the product reset.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "ColourIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub MinProductStrengthFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Runs on text changes of the minimum strength box. Range checks happen only in
            ' MinProductStrengthFilterTextBox_Leave, so an out-of-range value stays in the box
            ' until focus leaves it; here only Filters_IsValid decides whether Filter is enabled.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "MinProductStrengthFilterTextBox_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub MaxProductStrengthFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Maximum strength counterpart, bounded by MaxProductStrengthFilterTextBox_Leave when
            ' focus leaves the box.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "MaxProductStrengthFilterTextBox_TextChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub FilterOrderStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Order status combo, reset to -2 by ClearFilterButton_Click; it follows the plain
            ' pattern.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "FilterOrderStatusIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Account manager combo, keyed by UID like the sale-by combo; plain pattern.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "AccountManagerUIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub SaleByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Sale-by combo: plain pattern, independent of the account manager filter.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "SaleByUIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub PaymentMethodIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Payment method combo: plain pattern.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "PaymentMethodIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's ValueChanged event
        '''</summary>
        Public Sub IsCreditFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Credit checkbox handler. The credit, delivery and not-delivery checkboxes are
            ' separate report arguments and are not linked to each other here.
            Try
                With _cfg.Fields
                    ' Set dependent permission state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate Grid cache
                    Grid_DATA.CacheItem = Nothing
                    'Invalidate SalesAnalysis_EmailAddress grid cache
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'On data entry allow filter panel to be collapsed
                        _cfg.IsFilterButtonClicked = False

                        'Show the Content Panel (just in case it isn't already)
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "IsCreditFilterCheckBox_ToggleStateChanged")
            End Try
        End Sub

        '''<summary>
        ''' Handles the control's Leave event
        '''</summary>
        Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            ' Each bound is checked in turn, and a violating value is replaced by Nothing after
            ' the message. The second test re-reads Value, so it is skipped once the first has
            ' cleared it, and at most one message appears per Leave. Example: a date before
            ' MinValue shows the "before" message, Value becomes Nothing, and the MaxValue test
            ' sees Nothing and does nothing.
            With _cfg.Fields
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    ' In .NET formatting the slashes in dd/MM/yyyy are the culture's date
                    ' separator, so the separator shown follows the current culture.
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the control's Leave event
        '''</summary>
        Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Same two-step bound check for the To date. An empty field is accepted, since
                ' both tests need a non-Nothing value.
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the control's Leave event
        '''</summary>
        Public Sub MinProductStrengthFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' {0:p2} formats the bound as a percentage with two decimals, multiplying by 100.
                ' A bound of 0.05 would show as 5.00 %, with spacing set by the culture.
                If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue))
                    .MinProductStrengthFilterTextBox.Value = Nothing
                End If
                If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue))
                    .MinProductStrengthFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        '''<summary>
        ''' Handles the control's Leave event
        '''</summary>
        Public Sub MaxProductStrengthFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' The maximum strength box gets the same bounds check and p2 formatting. As with
                ' the dates, clearing after the lower-bound message skips the upper-bound test.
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

#Region " State Code "
        ''' <summary>
        ''' Builds the State from the two grid caches only: hasDatasetError is True just when both
        ''' Grid_DATA and SalesAnalysis_EmailAddressGrid_DATA have no cache item. Example: a loaded
        ''' grid cache with the email cache Nothing gives False; both Nothing, as each filter-change
        ''' handler leaves them, gives True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                ' Check if entire dataset has or can be retrieved
                Dim hasDatasetError = Grid_DATA.CacheItem Is Nothing AndAlso SalesAnalysis_EmailAddressGrid_DATA.CacheItem Is Nothing

                ' Instantiate the state
                Return New State(hasDatasetError)

            End With
        End Function

        ''' <summary>
        ''' Order matters. The new State is taken first, the four controls' permissions are reset,
        ''' state-driven permissions are set, and ApplyPermissionType runs last so the applied
        ''' result includes the new state.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    ' Get current state
                    _currentState = GetState()

                    ' Reset controls dependent on state
                    .GridTab.ControlPermissions.ResetState()
                    .SalesAnalysis_EmailAddressTab.ControlPermissions.ResetState()
                    .ExportSalesAnalysisButton.ControlPermissions.ResetState()
                    .ExportEmailListButton.ControlPermissions.ResetState()

                    ' Set controls dependent on state
                    If _currentState.HasInvalidGrid Then .ExportSalesAnalysisButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' Only the two export buttons are disabled by HasInvalidGrid; the tabs are
                    ' reset and re-applied but receive no state permission here.
                    If _currentState.HasInvalidGrid Then .ExportEmailListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' Re-apply permissions
                    .ExportSalesAnalysisButton.ControlPermissions.ApplyPermissionType()
                    .ExportEmailListButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                    .SalesAnalysis_EmailAddressTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                ' Exceptions caught here abort the screen through the same SetAbortAndClose path
                ' as the filter handlers. Because RefreshState catches every Exception itself, the
                ' exceptions it catches do not reach the filter handlers that call it.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Abort if necessary
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_SalesAnalysis\SalesOrderLine_SalesAnalysis.Details\BusinessLogic.vb", "RefreshState")
            End Try
        End Sub
#End Region

    End Class
End Namespace
