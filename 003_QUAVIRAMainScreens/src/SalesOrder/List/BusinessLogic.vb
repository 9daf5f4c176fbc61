' Runs the sales order list screen: it handles filter edits, the Filter and Clear buttons, grid
' row buttons, keyboard shortcuts and the Excel export, all through the one Configuration object
' `_cfg`, which holds the fields, the data binder and the screen flags. Every filter change
' handler drops the cached grid data, hides the content panel once the screen is initialised, and
' calls RefreshState. As a result the grid only shows rows again after FilterButton_Click runs
' `_cfg.Refresh`. The sale number box and the client PO reference box act as super filters: when
' one gets a value, the other filters are saved into shared lock fields, cleared and locked, and
' they are restored when that box is emptied. RefreshState derives State from the cached grid data
' and uses it to enable or disable the export button.
Option Explicit On

Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Components.Forms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.DataSource
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.SalesOrder.Excel
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Helpers
Imports QUAVIRA.Main.Screens.SalesOrder.Details
Imports QUAVIRA.Main.Screens.SalesOrder.Editor
Imports QUAVIRA.Main.Screens.SalesOrder_Generate.Editor
Imports QUAVIRA.Main.Screens.SalesOrder.List
Imports QUAVIRA.Main.Screens.ClientReceipt.List
Imports QUAVIRA.Main.Screens.Client.Selector

Namespace SalesOrder.List
''' <summary>
''' Keeps only the super filter snapshot and the last computed State; every control value it reads
''' or writes lives in `_cfg.Fields`, so each instance works on the one Configuration given to its
''' constructor.
''' </summary>
Public Class BusinessLogic

#Region "Constructor & State"

    ''' <summary>
    ''' The only link to the screen: fields, data binder, custom methods, spawn parameters and the
    ''' abort flags are all reached through it. It is assigned only in the constructor and is never
    ''' replaced afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration and reads nothing from it, so the screen's fields need not be
    ''' ready when this object is built; they must be ready before any handler below runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


    ''' <summary>
    ''' Stays Nothing until RefreshState runs for the first time. After that it holds the State
    ''' computed from the cache at the moment of the most recent refresh, not a live view.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only access to the last computed State; only RefreshState assigns the backing field, so
    ''' callers see a value that may be stale until the next filter change or refresh.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    'We need to track if And which Parameter IsSuperFiltered first so that later when other super filter changes are
    'dected we don't "lock" the Fields/Parameters that were added through another "lock" - ie we do not want multiple
    'super filters selected inside the screen, only one selected at a time in the screen

    'used to lock current values while changing the values of other fields
    'needed for SuperFilter
    'a Super filter (Lock Filter) allows us to lock a parameter (Filter value( but still allows the value to be changed
    'if a super filter is not enabled, then the other lockable fields will allows us to clear this Filter set (setting value/text == Nothing)
    'for each logic module we need to set these locksettings
    'Flag to track if a superfilter is active
    Private _isSalesOrderNoSuperFilterActive As Boolean
    ''' <summary>
    ''' Each flag is set by the first change that gives its box a value, and cleared when that box
    ''' is emptied or by ResetSuperFilterValues. While a flag is set, further edits to the same box
    ''' do not take a new snapshot, so the lock values keep the filters as they were before the
    ''' super filter started.
    ''' </summary>
    Private _isClientPORefSuperFilterActive As Boolean
    'Lock values
    Private _WooCommerceNoLockValue As Integer?
    ''' <summary>
    ''' The lock fields below hold the snapshot taken when a super filter activates. Both super
    ''' filters write to this one set, so the one that activates last overwrites it. The sale number
    ''' and client PO reference boxes have no lock value of their own, so neither is ever refilled
    ''' from here.
    ''' </summary>
    Private _FilterSaleLocationIDLockValue As Integer?
    Private _ClientIDLockValue As Integer?
    Private _OrderFromDateLockValue As Date?
    Private _OrderToDateLockValue As Date?
    Private _ClientTypeIDLockValue As Integer?
    Private _AccountManagerUIDLockValue As Integer?
    Private _SaleByUIDLockValue As Integer?
    Private _FilterOrderStatusIDLockValue As Integer?
    Private _StockTypeIDLockValue As Integer?
    Private _PaymentMethodIDLockValue As Integer?
    Private _DispatchFromDateLockValue As Date?
    Private _DispatchToDateLockValue As Date?
    ''' <summary>
    ''' The three check box snapshots are plain Boolean, read through `IsChecked.Value` and reset to
    ''' False, while the other lock values are nullable and reset to Nothing.
    ''' </summary>
    Private _IsTilburyDispatchLockValue As Boolean
    Private _IsUnpaidLockValue As Boolean
    Private _IsNotFullyDispatchedLockValue As Boolean

#End Region

#Region "Create SalesOrder"

    ''' <summary>
    ''' Opens the editor as a modal dialog with empty spawn parameters. It then opens the new
    ''' order's details screen only if the dialog was not cancelled and the editor set a
    ''' SalesOrderID. Any other outcome leaves the list as it was, and the list grid is not reloaded
    ''' here either way.
    ''' </summary>
    Public Sub ADDSALESORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())
            Dim editorFields = DirectCast(result.Fields, Editor.Fields)
            ' Both tests are needed: a result other than Cancel with no ID would otherwise open
            ' the details screen with an empty SalesOrderID.
            If result.Result <> System.Windows.Forms.DialogResult.Cancel AndAlso editorFields.SalesOrderID.HasValue Then MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.SalesOrderID = editorFields.SalesOrderID}, False)
        End With
    End Sub

    ''' <summary>
    ''' Same flow as the plain create button, but it seeds the generate editor with the ClientID
    ''' currently chosen in the filter panel. That value is Nothing when no client has been picked,
    ''' in which case the editor starts without one.
    ''' </summary>
    Public Sub ADDSALESORDER_GENERATEBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(SalesOrder_Generate.Editor.Configuration), New SalesOrder_Generate.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
            Dim generateFields = DirectCast(result.Fields, SalesOrder_Generate.Editor.Fields)
            If result.Result <> System.Windows.Forms.DialogResult.Cancel AndAlso generateFields.SalesOrderID.HasValue Then MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.SalesOrderID = generateFields.SalesOrderID}, False)
        End With
    End Sub

#End Region

#Region "Export Report"

    ''' <summary>
    ''' Builds the Excel report from the filter control values, not from the grid rows. Every filter
    ''' change clears the cache, and RefreshState then disables this button, so the controls
    ''' normally match the last filtered result whenever this can be clicked. Failures are reported
    ''' to the user, and the screen stays open in every case.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                ' The arguments are positional and must follow the report constructor's order:
                ' sale number, web order number, PO ref, location, client, order dates, client
                ' type, account manager, sale by, status, stock type, payment method, dispatch
                ' dates, then the three check boxes.
                Dim reportHelper = New ReportHelper(
                    New QUAVIRA.Common.Reports.SalesOrder.Excel.Report(
                        DirectCast(.SalesOrderNoFilterTextBox.Value, Integer?),
                        DirectCast(.WooCommerceNoFilterTextBox.Value, Integer?),
                        .ClientPORefFilterTextBox.Value,
                        .FilterSaleLocationIDFilterComboBox.SelectedValue,
                        .ClientID,
                        CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value,
                        CType(.OrderToDateFilterDatePicker, DateTimePicker).Value,
                        .ClientTypeIDFilterComboBox.SelectedValue,
                        .AccountManagerUIDFilterComboBox.SelectedValue,
                        .SaleByUIDFilterComboBox.SelectedValue,
                        .FilterOrderStatusIDFilterComboBox.SelectedValue,
                        .StockTypeIDFilterComboBox.SelectedValue,
                        .PaymentMethodIDFilterComboBox.SelectedValue,
                        CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value,
                        CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value,
                        .IsTilburyDispatchFilterCheckBox.IsChecked.Value,
                        .IsUnpaidFilterCheckBox.IsChecked.Value,
                        .IsNotFullyDispatchedFilterCheckBox.IsChecked.Value
                    )
                )

                ' OpenAsExcel signals failure through its return value and ErrorMessage, not by
                ' throwing. That case is shown here and does not go through the catch blocks.
                If Not reportHelper.OpenAsExcel() Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)

            Catch ex As CacheItemException
                ' A CacheItemException carries text meant for the user, so that text is shown
                ' unchanged; it is logged first, as in the general branch.
                QUAVIRA.Main.MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Return
            Catch ex As Exception
                ' Any other failure is logged and shown as a fixed prefix plus the exception
                ' message. Unlike the filter handlers, this does not abort the screen.
                QUAVIRA.Main.MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Return
            End Try
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Handles the screen's own shortcuts first, then passes the key to the custom methods hook. A
    ''' matched shortcut returns from the whole Sub: Return inside Try still runs Finally but skips
    ''' the second Try, so only keys with no branch here reach `CustomMethods.KeyDown`. Errors in
    ''' the first part abort the screen; errors in the hook are only logged.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            With _cfg

                ' F11 and Alt+C are swallowed: returning here keeps them from reaching the custom
                ' hook below.
                If e.KeyCode = Keys.F11 Then
                    Return
                End If

                ' And does not short-circuit, but both operands are plain property reads, so the
                ' result is the same as with AndAlso.
                If e.Alt = True And e.KeyCode = Keys.C Then
                    Return
                End If


                ' F4 does not toggle the panel itself; it highlights the button that would. A
                ' width of 0 on the expanded filter column means the panel is collapsed, so the
                ' expand button is highlighted; any other width highlights the collapse button.
                If (e.KeyCode = Keys.F4) Then
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then _cfg.Fields.FilterPanelExpandButton.Highlight() Else _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    Return
                End If

                'Recognise the Filter Shortcut
                If (e.Alt = True And e.KeyCode = Keys.F) Then
                    ' The shortcut acts only when the Filter button currently has Edit permission.
                    ' A Filter button disabled through its modal permission by the change handlers
                    ' cannot be bypassed from the keyboard. The button is selected first so that
                    ' focus moves to it, as it would on a real click.
                    If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                        _cfg.Fields.FilterPanelFilterButton.Select()
                        _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

                ' Alt+L mirrors Alt+F for the Clear button: the same Edit permission check, focus
                ' moved to the button, and a Return that keeps the key from reaching the custom
                ' hook.
                If (e.Alt = True And e.KeyCode = Keys.L) Then
                    If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                        _cfg.Fields.FilterPanelClearButton.Select()
                        _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

            End With

        Catch ex As ScreenDataException
            ' ScreenDataException supplies the error type, parameter text and user message, and
            ' all three are passed on to the abort. Any other exception is recorded as Undefined
            ' with the exception attached.
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            ' Hands the screen to the critical error handler only if one of the catches above set
            ' the abort flag; the Finally runs on every exit, including the shortcut Returns.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
        Try
            ' Runs even when the first block aborted the screen. Failures here are logged and
            ' swallowed, so an exception in the custom hook never closes the screen.
            _cfg.CustomMethods.KeyDown(e)
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid control on first use, then reloads it through the data binder only when
    ''' its current content cannot be trusted.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        ' The condition reduces to: reload if the screen is not yet initialised, or the grid has
        ' unsaved edits, or the cached grid data is not valid. With an initialised screen, a clean
        ' grid and valid data, nothing is reloaded. A reload replaces whatever the dirty grid
        ' held.
        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
            'causes potential lost changes
            _cfg.DataBinder.Refresh_Grid()
            ' The dependency permission is raised to Edit only after a reload; when no reload
            ' happens it keeps whatever value it had.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
        End If
    End Sub

#Region "Grids"
    ''' <summary>
    ''' Dispatches grid row buttons by name; any other name matches no Case and does nothing. Both
    ''' known buttons open their screen non-modally and quietly do nothing for a row whose
    ''' SalesOrderID cell is empty.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As System.Object, buttonName As String, row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case "GRID_VIEWCLIENTRECEIPTBUTTON"
                    If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Exit Sub
                    ' Opens the client receipt list for the row's client with DateFrom explicitly
                    ' Nothing. The cell is cast with DirectCast, so it must hold a boxed Integer
                    ' or Nothing.
                    App.MainForm.OpenScreen(GetType(ClientReceipt.List.Configuration), New ClientReceipt.List.SpawnParameters With {.ClientID = DirectCast(row.Value(Fields.Grid_Columns.ClientID), Integer?), .DateFrom = Nothing}, False)

                Case "GRID_EDITSALESORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Exit Sub
                    ' The SalesOrderID cell is passed straight to the details screen; the Nothing
                    ' check above ensures it always carries an ID here.
                    App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.Grid_Columns.SalesOrderID), Integer?)}, False)
            End Select

        End With
    End Sub

    ''' <summary>
    ''' A double click acts as the edit button, but only when that button could be used. With Edit
    ''' permission it always can; with View permission only if the button is neither a data action
    ''' nor modal. With any other permission the double click does nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)
        With _cfg.Fields
            If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse (Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
        End With
    End Sub

#End Region

#Region "Filter Controls Events"

    ''' <summary>
    ''' Checks both date ranges, then runs the query. All checks run before anything is shown, so a
    ''' user with both ranges reversed sees both messages in one box, one per line. A range is only
    ''' checked when both ends have a value, so an open-ended range passes.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
        Dim DispatchErrors As New List(Of String)
        With _cfg.Fields
            Dim orderFromDate = CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value
            Dim orderToDate = CType(.OrderToDateFilterDatePicker, DateTimePicker).Value
            ' Only a From strictly later than its To is rejected. Equal dates pass, which keeps
            ' one-day ranges valid, such as the default order range that Clear sets.
            If orderFromDate.HasValue And orderToDate.HasValue AndAlso orderFromDate > orderToDate Then
                DispatchErrors.Add("'Order Date From' cannot be after 'Order Date To'")
            End If
            Dim dispatchFromDate = CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value
            Dim dispatchToDate = CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value
            If dispatchFromDate.HasValue And dispatchToDate.HasValue AndAlso dispatchFromDate > dispatchToDate Then
                DispatchErrors.Add("'Actual Dispatch Date From' cannot be after 'Actual Dispatch Date To'")
            End If
        End With

        ' On any error the method leaves before touching the cache or the filter flag, so the
        ' screen keeps its current grid and state.
        If DispatchErrors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, DispatchErrors))
            Exit Sub
        End If
        ' Dropping the cache before Refresh forces the grid to load fresh rows for the current
        ' filters instead of reusing the last result.
        Grid_DATA.CacheItem = Nothing

        ' Set before Refresh so the refresh sees that the Filter button asked for it; every filter
        ' change handler and Clear set it back to False.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Restores the default filter set and refreshes with the filter flag off. The cache and spawn
    ''' parameters are dropped first, so nothing from the previous search, or from how the screen
    ''' was opened, carries into the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters()
            ' Super filter state is wiped before any box is touched: both flags are off, every
            ' lock value is empty, and the locked controls are back to Edit.
            ResetSuperFilterValues()

            ' The sale number and PO reference boxes are emptied before the other filters get
            ' their defaults. Even if emptying them brings back the lock values, which are blank
            ' at this point, the defaults set below are written last and win.
            .SalesOrderNoFilterTextBox.Value = Nothing
            .WooCommerceNoFilterTextBox.Value = Nothing
            .ClientPORefFilterTextBox.Value = Nothing
            ' The location defaults to the current user's current location, taken from the row
            ' SafeRows returns for index 0 of the user record. The `?.` makes the value Nothing
            ' when no row comes back.
            .FilterSaleLocationIDFilterComboBox.SelectedValue = GeneralHelpers.SafeRows(RENNONOR.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False).Data, 0)?.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)

            ' The key and the selector's display text are cleared separately because the selector
            ' shows a name while ClientID holds the key; clearing only one would leave them out of
            ' step.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            ' Both order dates are set to the same RENNONOR.SysDate value, so the default order range
            ' starts and ends on one day.
            CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = RENNONOR.SysDate
            CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = RENNONOR.SysDate
            .ClientTypeIDFilterComboBox.SelectedValue = Nothing
            .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            .SaleByUIDFilterComboBox.SelectedValue = Nothing
            .FilterOrderStatusIDFilterComboBox.SelectedValue = -1
            .StockTypeIDFilterComboBox.SelectedValue = Nothing
            .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
            CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = Nothing
            CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = Nothing
            .IsTilburyDispatchFilterCheckBox.IsChecked = False
            .IsUnpaidFilterCheckBox.IsChecked = False
            .IsNotFullyDispatchedFilterCheckBox.IsChecked = False

            ' Unlike Filter, Clear refreshes with IsFilterButtonClicked False.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

#End Region

#Region "Filter Layout Controls"

    ''' <summary>
    ''' Collapses the filter panel, then moves focus forward from the first control of the content
    ''' panel, so focus does not stay in a hidden filter. The cast requires the content panel to be
    ''' a TableLayoutPanel with at least one child.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the panel and puts focus on the first filter, so the user can type into it straight
    ''' away.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Filter SuperFilter Controls Events"

    ''' <summary>
    ''' Opens the client selector with no client preselected. On any result but Cancel, both the key
    ''' and the name are copied from the selector's fields; on Cancel the current client and its
    ''' text stay as they were.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
            If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
                .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Besides the shared change steps, this box is a super filter. The first time it gets a value,
    ''' every other filter except the PO reference is saved, cleared and locked, and the PO
    ''' reference box is emptied. Example: with location 3 and both order dates set, typing 1234
    ''' saves and blanks them; deleting 1234 restores location 3 and the dates, and unlocks all.
    ''' </summary>
    Public Sub SalesOrderNoFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                ' The Filter button's modal permission follows the validity of the filters on
                ' every change: Edit while the filters are valid, None while they are not.
                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None

                ' ----------------------------------------
                ' Superfilters
                ' ----------------------------------------
                If .SalesOrderNoFilterTextBox.Value Is Nothing Then
                    ' The flag drops first, then each saved value is written back. The PO
                    ' reference box is unlocked here but never refilled, and the selector text is
                    ' rebuilt after this block rather than set here.
                    _isSalesOrderNoSuperFilterActive = False
                    .WooCommerceNoFilterTextBox.Value = _WooCommerceNoLockValue
                    .FilterSaleLocationIDFilterComboBox.SelectedValue = _FilterSaleLocationIDLockValue
                    .ClientID = _ClientIDLockValue
                    CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = _OrderFromDateLockValue
                    CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = _OrderToDateLockValue
                    .ClientTypeIDFilterComboBox.SelectedValue = _ClientTypeIDLockValue
                    .AccountManagerUIDFilterComboBox.SelectedValue = _AccountManagerUIDLockValue
                    .SaleByUIDFilterComboBox.SelectedValue = _SaleByUIDLockValue
                    .FilterOrderStatusIDFilterComboBox.SelectedValue = _FilterOrderStatusIDLockValue
                    .StockTypeIDFilterComboBox.SelectedValue = _StockTypeIDLockValue
                    .PaymentMethodIDFilterComboBox.SelectedValue = _PaymentMethodIDLockValue
                    CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = _DispatchFromDateLockValue
                    CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = _DispatchToDateLockValue
                    .IsTilburyDispatchFilterCheckBox.IsChecked = _IsTilburyDispatchLockValue
                    .IsUnpaidFilterCheckBox.IsChecked = _IsUnpaidLockValue
                    .IsNotFullyDispatchedFilterCheckBox.IsChecked = _IsNotFullyDispatchedLockValue

                    ' Every filter this box can lock goes back to Edit, including the client PO
                    ' reference box and the selector button.
                    .WooCommerceNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientPORefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .AccountManagerUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .SaleByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .StockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .DispatchFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .DispatchToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsTilburyDispatchFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsUnpaidFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                Else
                    ' The flag guards the snapshot: without it, each further keystroke would save
                    ' the filters that were just cleared, and the later restore would bring back
                    ' only blanks.
                    If Not _isSalesOrderNoSuperFilterActive Then
                        _isSalesOrderNoSuperFilterActive = True
                        ' DirectCast requires the web order box to hold a boxed Integer or
                        ' Nothing; any other boxed type would throw and abort the screen through
                        ' the catches below.
                        _WooCommerceNoLockValue = DirectCast(.WooCommerceNoFilterTextBox.Value, Integer?)
                        _FilterSaleLocationIDLockValue = .FilterSaleLocationIDFilterComboBox.SelectedValue
                        _ClientIDLockValue = .ClientID
                        _OrderFromDateLockValue = CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value
                        _OrderToDateLockValue = CType(.OrderToDateFilterDatePicker, DateTimePicker).Value
                        _ClientTypeIDLockValue = .ClientTypeIDFilterComboBox.SelectedValue
                        _AccountManagerUIDLockValue = .AccountManagerUIDFilterComboBox.SelectedValue
                        _SaleByUIDLockValue = .SaleByUIDFilterComboBox.SelectedValue
                        _FilterOrderStatusIDLockValue = .FilterOrderStatusIDFilterComboBox.SelectedValue
                        _StockTypeIDLockValue = .StockTypeIDFilterComboBox.SelectedValue
                        _PaymentMethodIDLockValue = .PaymentMethodIDFilterComboBox.SelectedValue
                        _DispatchFromDateLockValue = CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value
                        _DispatchToDateLockValue = CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value
                        _IsTilburyDispatchLockValue = .IsTilburyDispatchFilterCheckBox.IsChecked.Value
                        _IsUnpaidLockValue = .IsUnpaidFilterCheckBox.IsChecked.Value
                        _IsNotFullyDispatchedLockValue = .IsNotFullyDispatchedFilterCheckBox.IsChecked.Value

                        ' Clearing must follow the snapshot above; in the other order the lock
                        ' fields would record blanks and the user's filters would be lost.
                        .WooCommerceNoFilterTextBox.Value = Nothing
                        .ClientPORefFilterTextBox.Value = Nothing
                        .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
                        .ClientID = Nothing
                        CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = Nothing
                        CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = Nothing
                        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                        .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                        .SaleByUIDFilterComboBox.SelectedValue = Nothing
                        .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
                        .StockTypeIDFilterComboBox.SelectedValue = Nothing
                        .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                        CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = Nothing
                        CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = Nothing
                        .IsTilburyDispatchFilterCheckBox.IsChecked = False
                        .IsUnpaidFilterCheckBox.IsChecked = False
                        .IsNotFullyDispatchedFilterCheckBox.IsChecked = False

                        ' Each saved filter is set to View while the super filter is active,
                        ' except the client selector button, which is set to None instead.
                        .WooCommerceNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientPORefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.None
                        .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .AccountManagerUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .SaleByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .StockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .DispatchFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .DispatchToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsTilburyDispatchFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsUnpaidFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                    End If
                End If

                ' Runs after both branches because only ClientID is written above. This call
                ' brings the selector's display text in line with the key that was just cleared or
                ' restored.
                _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()

                ' The shared tail of every filter handler: drop the cache, and once the screen is
                ' initialised mark the filter as not applied and hide the content panel, so no
                ' rows are shown for filters that were never run. RefreshState then sees no cache
                ' and disables export.
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As ScreenDataException
            ' Abort handling matches the other handlers: ScreenDataException details pass through,
            ' anything else is logged as Undefined, and Finally escalates when the abort flag is
            ' set.
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A plain filter handler with no super filter logic: update the Filter button's validity, drop
    ''' the cache, hide the content panel once initialised, and refresh State.
    ''' </summary>
    Public Sub WooCommerceNoFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the sale number super filter for the client PO reference box and writes to the same
    ''' lock fields. Activating it replaces any snapshot the sale number box took. In this version
    ''' the sale number box is the one emptied and locked, and this box is left out of its own lock
    ''' list.
    ''' </summary>
    Public Sub ClientPORefFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None

                ' ----------------------------------------
                ' Superfilters
                ' ----------------------------------------
                If .ClientPORefFilterTextBox.Value Is Nothing Then
                    ' The restore mirrors the sale number branch. The sale number box is unlocked
                    ' but not refilled, because there is no lock value for it.
                    _isClientPORefSuperFilterActive = False
                    .WooCommerceNoFilterTextBox.Value = _WooCommerceNoLockValue
                    .FilterSaleLocationIDFilterComboBox.SelectedValue = _FilterSaleLocationIDLockValue
                    .ClientID = _ClientIDLockValue
                    CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = _OrderFromDateLockValue
                    CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = _OrderToDateLockValue
                    .ClientTypeIDFilterComboBox.SelectedValue = _ClientTypeIDLockValue
                    .AccountManagerUIDFilterComboBox.SelectedValue = _AccountManagerUIDLockValue
                    .SaleByUIDFilterComboBox.SelectedValue = _SaleByUIDLockValue
                    .FilterOrderStatusIDFilterComboBox.SelectedValue = _FilterOrderStatusIDLockValue
                    .StockTypeIDFilterComboBox.SelectedValue = _StockTypeIDLockValue
                    .PaymentMethodIDFilterComboBox.SelectedValue = _PaymentMethodIDLockValue
                    CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = _DispatchFromDateLockValue
                    CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = _DispatchToDateLockValue
                    .IsTilburyDispatchFilterCheckBox.IsChecked = _IsTilburyDispatchLockValue
                    .IsUnpaidFilterCheckBox.IsChecked = _IsUnpaidLockValue
                    .IsNotFullyDispatchedFilterCheckBox.IsChecked = _IsNotFullyDispatchedLockValue

                    ' Unlocks the sale number box along with every other locked filter, so a
                    ' second super filter can be started again once this one is empty.
                    .SalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .WooCommerceNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .ClientTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .AccountManagerUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .SaleByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .StockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .DispatchFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .DispatchToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsTilburyDispatchFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsUnpaidFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                    .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
                Else
                    ' Only the first change with a value takes the snapshot; later edits in this
                    ' box keep the first one.
                    If Not _isClientPORefSuperFilterActive Then
                        _isClientPORefSuperFilterActive = True
                        _WooCommerceNoLockValue = DirectCast(.WooCommerceNoFilterTextBox.Value, Integer?)
                        _FilterSaleLocationIDLockValue = .FilterSaleLocationIDFilterComboBox.SelectedValue
                        _ClientIDLockValue = .ClientID
                        _OrderFromDateLockValue = CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value
                        _OrderToDateLockValue = CType(.OrderToDateFilterDatePicker, DateTimePicker).Value
                        _ClientTypeIDLockValue = .ClientTypeIDFilterComboBox.SelectedValue
                        _AccountManagerUIDLockValue = .AccountManagerUIDFilterComboBox.SelectedValue
                        _SaleByUIDLockValue = .SaleByUIDFilterComboBox.SelectedValue
                        _FilterOrderStatusIDLockValue = .FilterOrderStatusIDFilterComboBox.SelectedValue
                        _StockTypeIDLockValue = .StockTypeIDFilterComboBox.SelectedValue
                        _PaymentMethodIDLockValue = .PaymentMethodIDFilterComboBox.SelectedValue
                        _DispatchFromDateLockValue = CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value
                        _DispatchToDateLockValue = CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value
                        _IsTilburyDispatchLockValue = .IsTilburyDispatchFilterCheckBox.IsChecked.Value
                        _IsUnpaidLockValue = .IsUnpaidFilterCheckBox.IsChecked.Value
                        _IsNotFullyDispatchedLockValue = .IsNotFullyDispatchedFilterCheckBox.IsChecked.Value

                        ' Emptying the sale number box here means that, right after this super
                        ' filter activates, only this box holds a super filter value.
                        .SalesOrderNoFilterTextBox.Value = Nothing
                        .WooCommerceNoFilterTextBox.Value = Nothing
                        .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
                        .ClientID = Nothing
                        CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = Nothing
                        CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = Nothing
                        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                        .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                        .SaleByUIDFilterComboBox.SelectedValue = Nothing
                        .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
                        .StockTypeIDFilterComboBox.SelectedValue = Nothing
                        .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                        CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = Nothing
                        CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = Nothing
                        .IsTilburyDispatchFilterCheckBox.IsChecked = False
                        .IsUnpaidFilterCheckBox.IsChecked = False
                        .IsNotFullyDispatchedFilterCheckBox.IsChecked = False

                        ' The sale number box is locked with View like the other filters for as
                        ' long as this box holds a value.
                        .SalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .WooCommerceNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.None
                        .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .ClientTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .AccountManagerUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .SaleByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .StockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .DispatchFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .DispatchToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsTilburyDispatchFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsUnpaidFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                        .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
                    End If
                End If

                ' Brings the selector's display text in line with whichever ClientID value either
                ' branch left behind.
                _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()

                ' Same invalidation as every other handler; because the cache is now Nothing,
                ' GetState reports no grid data and export is disabled until Filter runs again.
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            ' Any unexpected failure, including one raised while restoring lock values, aborts the
            ' screen as Undefined with the exception attached.
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The location combo has no super filter logic: a new value only updates the Filter button,
    ''' drops the cache, hides the content panel and refreshes State.
    ''' </summary>
    Public Sub FilterSaleLocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                ' Filters_IsValid runs after the value has changed, so the Filter button reflects
                ' the new selection, not the old one.
                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to the client selector's text rather than to ClientID. No client lookup happens here,
    ''' only the shared validity and invalidation steps.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A From date later than its To is not rejected here. That check is made by
    ''' FilterButton_Click, so the user can adjust both ends in either order first.
    ''' </summary>
    Public Sub OrderFromDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                ' Any date change, even to the same day, drops the cached rows; the grid stays
                ' hidden until Filter is pressed.
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The end of the order range gets the same handling as its start, so changing either end hides
    ''' the grid until Filter runs again.
    ''' </summary>
    Public Sub OrderToDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Client type changes are handled like every plain filter: the Filter button's validity is
    ''' updated, the cache is dropped and export is disabled through RefreshState.
    ''' </summary>
    Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Account manager changes follow the shared pattern; the combo is among the filters a super
    ''' filter saves and locks, but nothing here checks for that.
    ''' </summary>
    Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The sale by combo follows the shared pattern; its value is also one of the fields the super
    ''' filters save and restore.
    ''' </summary>
    Public Sub SaleByUIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Status changes follow the shared pattern. Clear sets this combo to -1 while the super
    ''' filters blank it with Nothing, and both assignments pass through here.
    ''' </summary>
    Public Sub FilterOrderStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Stock type changes invalidate the last result like any other filter change.
    ''' </summary>
    Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Payment method changes invalidate the last result like any other filter change.
    ''' </summary>
    Public Sub PaymentMethodIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The dispatch range start is handled like the order dates. Clear blanks both dispatch dates,
    ''' so this range is open by default and FilterButton_Click skips its order check.
    ''' </summary>
    Public Sub DispatchFromDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The dispatch range end follows the same pattern; a reversed dispatch range is only reported
    ''' when Filter is clicked.
    ''' </summary>
    Public Sub DispatchToDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Check box toggles are handled like any value change, so toggling a box hides the grid until
    ''' Filter is pressed.
    ''' </summary>
    Public Sub IsTilburyDispatchFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other check boxes; the value read elsewhere through `IsChecked.Value`
    ''' is not examined here.
    ''' </summary>
    Public Sub IsUnpaidFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other check boxes; like them, this box's snapshot is a plain Boolean in
    ''' the lock fields.
    ''' </summary>
    Public Sub IsNotFullyDispatchedFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As ScreenDataException
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Filter Controls Leave Events"

    ''' <summary>
    ''' Checks the typed sale number against the box's own limits when focus leaves. An out-of-range
    ''' value is reported and wiped, not clamped. The lower bound is tested first; if it fails, the
    ''' value becomes Nothing and the IsNot Nothing guard skips the upper test.
    ''' </summary>
    Public Sub SalesOrderNoFilterTextBox_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                ' The `#` custom format prints the limit as a plain whole number with no
                ' separators, so a MinValue of 1 appears as 1 and a MaxValue of 999999 as 999999.
                MessageBoxHelper.ShowOK(String.Format("'Sale No' cannot be less than {0:#################}", .SalesOrderNoFilterTextBox.MinValue))
                .SalesOrderNoFilterTextBox.Value = Nothing
            End If

            If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Sale No' cannot be greater than {0:#################}", .SalesOrderNoFilterTextBox.MaxValue))
                .SalesOrderNoFilterTextBox.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same range check for the web order number box, using that box's own limits.
    ''' </summary>
    Public Sub WooCommerceNoFilterTextBox_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If .WooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .WooCommerceNoFilterTextBox.Value < .WooCommerceNoFilterTextBox.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Web Order No' cannot be less than {0:#################}", .WooCommerceNoFilterTextBox.MinValue))
                .WooCommerceNoFilterTextBox.Value = Nothing
            End If

            If .WooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .WooCommerceNoFilterTextBox.Value > .WooCommerceNoFilterTextBox.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Web Order No' cannot be greater than {0:#################}", .WooCommerceNoFilterTextBox.MaxValue))
                .WooCommerceNoFilterTextBox.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks the picked date against the picker's own MinValue and MaxValue when focus leaves. A
    ''' date outside them is reported, with the limit formatted as day/month/year, and the picker is
    ''' emptied rather than moved to the limit.
    ''' </summary>
    Public Sub OrderFromDateFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value < CType(.OrderFromDateFilterDatePicker, DateTimePicker).MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be before {0:dd/MM/yyyy}", CType(.OrderFromDateFilterDatePicker, DateTimePicker).MinValue))
                CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If

            If CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value > CType(.OrderFromDateFilterDatePicker, DateTimePicker).MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be after {0:dd/MM/yyyy}", CType(.OrderFromDateFilterDatePicker, DateTimePicker).MaxValue))
                CType(.OrderFromDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same limit check for the end of the order range; it does not compare the value with the From
    ''' date.
    ''' </summary>
    Public Sub OrderToDateFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If CType(.OrderToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.OrderToDateFilterDatePicker, DateTimePicker).Value < CType(.OrderToDateFilterDatePicker, DateTimePicker).MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be before {0:dd/MM/yyyy}", CType(.OrderToDateFilterDatePicker, DateTimePicker).MinValue))
                CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If

            If CType(.OrderToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.OrderToDateFilterDatePicker, DateTimePicker).Value > CType(.OrderToDateFilterDatePicker, DateTimePicker).MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be after {0:dd/MM/yyyy}", CType(.OrderToDateFilterDatePicker, DateTimePicker).MaxValue))
                CType(.OrderToDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same limit check for the start of the dispatch range, with its own message text and the
    ''' picker's own limits.
    ''' </summary>
    Public Sub DispatchFromDateFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value < CType(.DispatchFromDateFilterDatePicker, DateTimePicker).MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Actual Dispatch Date From' cannot be before {0:dd/MM/yyyy}", CType(.DispatchFromDateFilterDatePicker, DateTimePicker).MinValue))
                CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If

            If CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value > CType(.DispatchFromDateFilterDatePicker, DateTimePicker).MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Actual Dispatch Date From' cannot be after {0:dd/MM/yyyy}", CType(.DispatchFromDateFilterDatePicker, DateTimePicker).MaxValue))
                CType(.DispatchFromDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same limit check for the end of the dispatch range. As with the others, a value cleared here
    ''' leaves the range open at this end.
    ''' </summary>
    Public Sub DispatchToDateFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value < CType(.DispatchToDateFilterDatePicker, DateTimePicker).MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Actual Dispatch Date To' cannot be before {0:dd/MM/yyyy}", CType(.DispatchToDateFilterDatePicker, DateTimePicker).MinValue))
                CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If

            If CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value > CType(.DispatchToDateFilterDatePicker, DateTimePicker).MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Actual Dispatch Date To' cannot be after {0:dd/MM/yyyy}", CType(.DispatchToDateFilterDatePicker, DateTimePicker).MaxValue))
                CType(.DispatchToDateFilterDatePicker, DateTimePicker).Value = Nothing
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Puts the super filters back to idle: both flags off, every lock value empty or False, and
    ''' every lockable control back to Edit. No filter values are touched, so callers such as
    ''' ClearFilterButton_Click must set those themselves. The sale number and PO reference boxes
    ''' are not in the unlock list.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()
        With _cfg.Fields
            _isSalesOrderNoSuperFilterActive = False
            _isClientPORefSuperFilterActive = False
            _WooCommerceNoLockValue = Nothing
            _FilterSaleLocationIDLockValue = Nothing
            _ClientIDLockValue = Nothing
            _OrderFromDateLockValue = Nothing
            _OrderToDateLockValue = Nothing
            _ClientTypeIDLockValue = Nothing
            _AccountManagerUIDLockValue = Nothing
            _SaleByUIDLockValue = Nothing
            _FilterOrderStatusIDLockValue = Nothing
            _StockTypeIDLockValue = Nothing
            _PaymentMethodIDLockValue = Nothing
            _DispatchFromDateLockValue = Nothing
            _DispatchToDateLockValue = Nothing
            _IsTilburyDispatchLockValue = False
            _IsUnpaidLockValue = False
            _IsNotFullyDispatchedLockValue = False

            .WooCommerceNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .ClientTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .AccountManagerUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .SaleByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .StockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .DispatchFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .DispatchToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .IsTilburyDispatchFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .IsUnpaidFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit

        End With
    End Sub

    ''' <summary>
    ''' The single flag passed to State is True when nothing is cached, as after any filter change,
    ''' or when the cached data is empty. OrElse keeps `.Data` from being read when CacheItem is
    ''' Nothing.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(
            Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

    ''' <summary>
    ''' Recomputes State and reapplies permissions for the grid tab and the export button. Resetting
    ''' first removes any restriction left by the previous call, so export becomes usable again once
    ''' data arrives. Example: after Filter loads rows, export keeps its normal permission; after
    ''' any filter change the cache is Nothing and export gets None.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                .GridTab.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()

                ' Only the export button gets a state-based restriction; the grid tab is reset and
                ' reapplied but never restricted here.
                If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.None

                ' Applying after the reset and the optional None pushes the combined permission to
                ' the controls; skipping this would leave them showing the previous state.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            ' State refresh failures abort the screen just like failures in the filter handlers
            ' that call this method.
            With ex
                _cfg.SetAbortAndClose(.ErrorType, ex.Message, Nothing, .ParameterText, .UserErrorMessage)
            End With
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Undefined, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

End Class

End Namespace
