' Drives the stock movement list screen: it answers filter edits, the Filter and Clear buttons,
' keyboard shortcuts, grid buttons and the Excel export, all through the one configuration held in
' _cfg. Each filter change handler takes the same path: it re-checks filter validity to enable or
' disable the Filter button, drops the cached grid data in Grid_DATA, hides the content panel once
' the screen is initialised, and calls RefreshState. Within this class, a reload is requested
' through _cfg.Refresh by FilterButton_Click and ClearFilterButton_Click, and RefreshGrids_GridTab
' decides whether the grid really needs new data. RefreshState derives a State from the cached
' data and uses it to enable or disable the export button. Most handlers pass failures to
' _cfg.SetAbortAndClose and, in Finally, escalate to MainForm.ScreenCriticalError when the abort
' flag is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Reports.StockHistory.Excel
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base.App

Namespace Stock_Movement.List
''' <summary>
''' Keeps no screen data of its own beyond the last computed State; everything else is read from and
''' written to _cfg and its Fields.
''' </summary>
Public Class BusinessLogic

#Region " Variables Region "

    ''' <summary>
    ''' Owning screen configuration, set once in the constructor; it gives access to Fields,
    ''' DataBinder, the IsInitialised, IsFilterButtonClicked and abort flags, and screen-level
    ''' actions such as Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Last State built by GetState; only RefreshState assigns it, so it keeps its default until
    ''' RefreshState first runs.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Reflects the state as of the last RefreshState call, not the live cache, so it can lag
    ''' behind Grid_DATA if the cache changes without a RefreshState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Constructors Region "

    ''' <summary>
    ''' Only stores the configuration; every handler reads _cfg.Fields, so the fields must already
    ''' exist before any event reaches this class.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Methods Region "

    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Builds the report from the filter controls themselves, not from the grid rows; the
            ' constructor arguments are positional and must stay in the order Report expects, and
            ' product and client come from the stored ProductID and ClientID rather than the
            ' selector text.
            Try
                'this will export the report
                Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New Report(.LocationIDFilterComboBox.SelectedValue, .StockLocationIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductID, .MovementTypeIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .StockTypeIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .IsOurStockFilterCheckBox.IsChecked, .IsCurrentFilterCheckBox.IsChecked, .ClientID, .AddedByUIDFilterComboBox.SelectedValue))

                ' OpenAsExcel signals failure through its Boolean result rather than an exception,
                ' and ErrorMessage then holds the text shown to the user.
                If Not reportHelper.OpenAsExcel() Then
                    'when there is an error opening the report
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If
            Catch ex As CacheItemException
                ' A CacheItemException carries a message meant for the user. Any other exception
                ' is logged and its message is shown.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                ' Unlike the filter handlers, neither catch branch here sets the abort flag, so
                ' the screen stays open after a failed export.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Exit Sub

            End Try
        End With
    End Sub

    ''' <summary>
    ''' Each recognised shortcut exits at once so later checks never see it; keys not listed fall
    ''' through with no effect.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg

                ' Note: To specify a KeyCode, use the following form:
                '		If e.KeyCode = eKeys.<KeyCode> Then
                '		If e.Alt And e.KeyCode = eKeys.<KeyCode> Then
                '		If e.Control And e.KeyCode = eKeys.<KeyCode> Then

                ' Handle global shortcuts
                If e.KeyCode = Keys.F11 Then Exit Sub
                ' Print
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub
                ' Close

                If e.KeyCode = Keys.F4 Then
                    ' Toggles the expand/collapse button of the filter panel
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0! Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    ' F4 is consumed here, so no later shortcut check runs for it.
                    Exit Sub
                End If

                ' Alt+F follows the same path as clicking Filter, but only while the button's
                ' current permission is Normal; the key is consumed either way.
                If e.Alt And e.KeyCode = Keys.F Then
                    ' Click the filter 'Filter' button
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Passing Nothing for sender and e works because FilterButton_Click reads
                        ' neither.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                ' Alt+L mirrors Alt+F for the Clear button and resets every filter through
                ' ClearFilterButton_Click.
                If e.Alt And e.KeyCode = Keys.L Then
                    'Click the filter 'Clear' button
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are handed unchanged to the abort request.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is logged under the default handler entry type.
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            ' The abort flag is read on every exit from the handler, including normal completion,
            ' and a set flag hands the screen to MainForm.ScreenCriticalError.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it through the data binder unless a reload
    ''' is clearly unnecessary.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        ' Skips the reload only when all three hold: the screen has finished initialising, the
        ' grid has no pending changes and Grid_DATA reports valid data. Example: during first load
        ' _cfg.IsInitialised is False, so the reload always runs.
        If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
            Return
        End If

        _cfg.DataBinder.Refresh_Grid()

        ' The dependency permission is set to Normal only after a reload, so an early return
        ' leaves it as it was.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
    End Sub

    ''' <summary>
    ''' Maps a grid button name to the detail screen it opens and passes the matching ID from the
    ''' clicked row; names not listed do nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITSALESORDER_CREDITBUTTON"
                    ' Every branch skips rows with no MovementID, so no detail screen opens from
                    ' such a row.
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    ' The credit button also opens a sales order, but passes CreditSalesOrderID
                    ' instead of SalesOrderID.
                    App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.CreditSalesOrderID)})

                Case "GRID_EDITSALESORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})

                Case "GRID_EDITPURCHASEORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters() With {.PurchaseOrderID = row.Value(Fields.Grid_Columns.PurchaseOrderID)})

                Case "GRID_EDITPICKLISTBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    ' Pick lists open with HasStock and IsNotZero both set to True.
                    App.MainForm.OpenScreen(GetType(PickList.Details.Configuration), New PickList.Details.SpawnParameters() With {.HasStock = True, .IsNotZero = True, .PickListID = row.Value(Fields.Grid_Columns.PickListID)})

                Case "GRID_EDITBONDEDPICKLISTBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    ' Bonded pick lists get only their own ID; this branch is also the target of a
                    ' row double-click.
                    App.MainForm.OpenScreen(GetType(BondedPickList.Details.Configuration), New BondedPickList.Details.SpawnParameters() With {.BondedPickListID = row.Value(Fields.Grid_Columns.BondedPickListID)})

                Case "GRID_EDITSTOCKTAKEBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) Is Nothing Then Exit Sub

                    ' Stock takes open on the main tab and receive both the product ID and the
                    ' stocktake ID from the row.
                    App.MainForm.OpenScreen(GetType(StockTake.Details.Configuration), New StockTake.Details.SpawnParameters() With {.IsMainTab = True, .ProductID = row.Value(Fields.Grid_Columns.ProductID), .StocktakeID = row.Value(Fields.Grid_Columns.StocktakeID)})


            End Select

        End With
    End Sub

    ''' <summary>
    ''' Opens a row only if the user may use the fifth drop-down menu item (index 4): either its
    ''' permission is Normal, or it is ReadOnly and that item is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            If Not (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly] AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.IsModal)) Then Exit Sub 'does not have permission to view the row

            'handle the bonded pick list
            If CBool(row.Value(Fields.Grid_Columns.HasBondedPickList)) Then
                ' Only rows flagged HasBondedPickList open anything, and the call goes through
                ' Grid_ButtonClick so it shares the MovementID guard; other rows do nothing on
                ' double-click.
                Grid_ButtonClick(sender, "GRID_EDITBONDEDPICKLISTBUTTON", row)
                Exit Sub
            End If

        End With
    End Sub

    ''' <summary>
    ''' Checks the date range and, if it passes, discards cached data, marks the filters as applied
    ''' and asks the configuration to refresh.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim errors As New List(Of String)

            Dim dateFrom = .DateFromFilterDatePicker.Value

            Dim dateTo = .DateToFilterDatePicker.Value

            ' Example: From 10/03 and To 09/03 adds the error; equal dates pass, since only a
            ' strictly later From date fails.
            If (dateFrom > dateTo) Then errors.Add("'From Date' cannot be after 'To Date'")


            If errors.Count > 0 Then
                ' All collected errors are shown in one message, one per line, and nothing is
                ' refreshed or cleared.
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))

            Else

                ' Clearing the cache first makes GetState report no grid data until new data
                ' arrives.
                Grid_DATA.CacheItem = Nothing
                ' Records that the current filters have been applied; every filter change handler
                ' below sets it back to False.
                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()
            End If
        End With
    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' Drops cached data before any filter is reset.
            Grid_DATA.CacheItem = Nothing
            ' The spawn parameters the screen was opened with are replaced by a new default set.
            _cfg.SpawnParameters = New SpawnParameters

            .LocationIDFilterComboBox.SelectedValue = Nothing
            .StockLocationIDFilterComboBox.SelectedValue = Nothing
            .ProductTypeIDFilterComboBox.SelectedValue = Nothing
            ' ProductID and its selector text are cleared together, as are ClientID and its
            ' selector below, because the export uses the stored ID while the selector only shows
            ' a name.
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing
            .MovementTypeIDFilterComboBox.SelectedValue = Nothing
            ' Both dates default to RENNONOR.SysDate, which gives a one-day range.
            .DateFromFilterDatePicker.Value = RENNONOR.SysDate
            .DateToFilterDatePicker.Value = RENNONOR.SysDate
            .StockTypeIDFilterComboBox.SelectedValue = Nothing
            .PurchaseOrderNoFilterTextBox.Value = Nothing
            ' Both check boxes default to checked, not cleared.
            .IsOurStockFilterCheckBox.IsChecked = True
            .IsCurrentFilterCheckBox.IsChecked = True
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .AddedByUIDFilterComboBox.SelectedValue = Nothing
            ' The flag is reset before Refresh, so the refresh runs with the filters marked as not
            ' applied.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        ' Toggles back to the expand filter button
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves relative to the first control in the content panel, so it
        ' is not left in the hidden filter panel.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        'Toggles back to the collapse filter button
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        ' Expanding puts focus back on the first filter control.
        _cfg.SelectFirstFilter()
    End Sub

    Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Opens the product selector as a modal dialog, limited to the product type chosen in
            ' the filter, and copies the chosen product back.
            Dim primaryKeyID As New Product.Selector.SpawnParameters

            primaryKeyID.Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue
            ' ProductID is passed as Nothing even when a product is already chosen.
            primaryKeyID.ProductID = Nothing

            Dim screenResult = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), primaryKeyID)

            ' On Cancel the current product filter is kept unchanged.
            If screenResult.Result = DialogResult.Cancel Then
                'do nothing
            Else
                ' The ID feeds the export and the filters; the full name is only what the selector
                ' displays.
                .ProductID = CType(screenResult.Fields, Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(screenResult.Fields, Product.Selector.Fields).ProductFullName
            End If
        End With
    End Sub

    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Same pattern for clients, with no type restriction; on Cancel the client filter is
            ' left as it is.
            Dim primaryKeyID As New Client.Selector.SpawnParameters

            primaryKeyID.ClientID = Nothing

            Dim screenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), primaryKeyID)

            If screenResult.Result = DialogResult.Cancel Then
                'do nothing
            Else
                .ClientID = CType(screenResult.Fields, Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(screenResult.Fields, Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Shared filter-change step, repeated in each handler below: the Filter button is
                ' enabled only while the data binder reports the filters valid, via the modal
                ' permission layer.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                ' Dropping the cache means RefreshState below disables export until the grid is
                ' loaded again.
                Grid_DATA.CacheItem = Nothing

                ' Before the screen is initialised, filter values set during setup leave
                ' IsFilterButtonClicked and content visibility as they are.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    ' Hiding the content panel keeps results from the old filters out of view
                    ' until Filter is clicked again.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' RefreshState runs on every change, so the export button tracks the now-empty
                ' cache straight away.
                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub StockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Stock location changes follow the same steps as the location handler, with no
                ' extra side effects.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Besides the shared steps, a new product type clears the chosen product, because
                ' the product selector is limited to the selected type and the old product may not
                ' match it.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                ' The product selector button is re-enabled at dependency level whenever the type
                ' changes, including when it is cleared.
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Product text changes follow the shared steps; ProductID itself is not touched
                ' here.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub MovementTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Movement type changes follow the shared steps with no extra side effects.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' A From date change re-checks validity at once; the From-after-To rule is checked
                ' again when Filter is clicked.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' To date changes follow the same steps as the From date handler.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Stock type changes follow the shared steps with no extra side effects.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Purchase order number edits follow the shared steps; its range is checked
                ' separately when the box loses focus.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsOurStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Toggling the our-stock box follows the shared steps, so even a toggle back to
                ' the old value drops the cache.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsCurrentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Toggling the current box follows the same steps as the our-stock box.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Client text changes follow the shared steps; ClientID itself is not touched
                ' here.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Changing the added-by user follows the shared steps with no extra side effects.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' When focus leaves, the From date is checked against the picker's MinValue and
            ' MaxValue; an out-of-range date is reported with the limit shown as dd/MM/yyyy and
            ' then cleared.
            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                'when the date is less than the minimum date
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If

            ' Because the first check clears the value, this test fails on Nothing after it, so at
            ' most one message appears per leave.
            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                'when the date is more than the maximum date
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Same range check for the To date, with the same at-most-one-message behaviour.
            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                'when the date is less than the minimum date
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                .DateToFilterDatePicker.Value = Nothing
            End If

            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                'when the date is more than the maximum date
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                .DateToFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Same range check for the purchase order number; the # format prints the limit as a
            ' plain integer with no grouping, for example 500 shows as 500.
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                'when the value is less than the minimum value
                MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue))
                .PurchaseOrderNoFilterTextBox.Value = Nothing
            End If

            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                'when the value is more than the maximum value
                MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue))
                .PurchaseOrderNoFilterTextBox.Value = Nothing
            End If
        End With
    End Sub

    Protected Function GetState() As State
        With _cfg.Fields
            ' OrElse short-circuits, so Data is never read when CacheItem is Nothing; the flag
            ' passed to State is True for a missing cache or for empty data.
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' Recomputes State from the cache and re-applies permissions for the grid tab and
                ' the export button.
                _currentState = GetState()

                ' Permissions are reset before the state rule is applied, so a Disabled state from
                ' an earlier call does not linger once data is present.
                .GridTab.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()


                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

                ' Applying after the state permission is set pushes the combined result to the
                ' controls.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Parameter:=ex.ParameterText, userMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MainForm.eLogEntryType.DefaultExceptionHandler, ex:=ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
