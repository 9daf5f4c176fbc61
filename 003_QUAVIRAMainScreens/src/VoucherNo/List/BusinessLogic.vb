' Handles the events of a voucher number list screen: exporting an Excel gift voucher report built
' from the current filter values, keyboard shortcuts, grid buttons and row double-clicks that open
' other screens, and the filter panel's buttons and fields. All shared state lives in the
' Configuration held in _cfg, which supplies the Fields, the DataBinder, the Refresh call and the
' abort flags. A change to any filter field clears Grid_DATA's cached item, hides the content
' panel once the screen is initialised, and calls RefreshState. RefreshState builds a State from
' whether cached grid data exists and disables the export button when it does not. Most handlers
' send exceptions through SetAbortAndClose and check IsAbortAndClose in a Finally block, which
' reports a critical screen error.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Structures
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls.Base
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Common.Reports

Namespace VoucherNo.List

    ''' <summary>
    ''' Holds no data of its own beyond the configuration and the last computed State, so every
    ''' handler reads and writes screen data through _cfg.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor and used by every handler, so the configuration passed in
        ''' must not be Nothing or the first event will throw.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "States"

        'current state
        Friend ReadOnly Property CurrentState As State

#End Region

#Region "Creator"

        Public Sub New(ByVal config As Configuration)
            'do not delete, set associated config
            Me._cfg = config
        End Sub

#End Region

#Region "Export Report"

        ''' <summary>
        ''' Passes the client ID, the two voucher number filters and the two checkbox states to the
        ''' report in that order, so the export matches the filters shown rather than the grid's
        ''' last loaded data.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    Dim rh As CloudStreet.Reporting.Helpers.ReportHelper = New CloudStreet.Reporting.Helpers.ReportHelper(
                        New QUAVIRA.Common.Reports.GiftVoucher.Excel.Report(.ClientID, .VoucherNoFilterTextBox.Value, .WooCommerceVoucherNoFilterTextBox.Value, .HasValueRemainingFilterCheckBox.IsChecked.Value, .IsDispatchedFilterCheckBox.IsChecked.Value))
                    ' OpenAsExcel returns False when the workbook cannot be opened, and the
                    ' helper's ErrorMessage is then shown instead of an exception being raised.
                    If Not rh.OpenAsExcel Then
                        MessageBoxHelper.ShowOK(rh.ErrorMessage, False)
                    End If
                Catch CEx As CacheItemException
                    ' Cache errors carry a message for the user. Any other error is logged
                    ' and its message is shown.
                    MainForm.LogCustomMethodException(CEx)
                    MessageBoxHelper.ShowOK(CEx.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    ' Any other failure, including one raised while the report object is built, is
                    ' logged and its message appended to a fixed prefix for the user.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                    Exit Sub
                End Try
            End With
        End Sub

#End Region

#Region "Key Down"

        ''' <summary>
        ''' F11 and Alt+C return without doing anything, so those combinations get no action from
        ''' this screen; the other branches act only when their target control is usable.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    'check for action key combinations
                    If e.KeyCode = Keys.F11 Then
                        'disable the save to xml method
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'disable the copy function
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A width of zero for the expanded filter panel column means the panel is
                        ' collapsed, so F4 highlights the expand button; any other width
                        ' highlights the collapse button.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        'shortcut for filtering
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' The button is selected first so focus leaves the filter field being
                            ' edited before the filter runs, and the click handler is called
                            ' directly with no sender or event arguments.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        'shortcut for clearing filters
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Same pattern as Alt+F: only runs when the clear button is Enabled,
                            ' otherwise the shortcut is ignored.
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With

            Catch CSEx As ScreenDataException
                ' The third argument is left out so the exception's error type, message, parameter
                ' text and user message are passed through unchanged.
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                ' Finally also runs after the Exit Sub statements above, so a set IsAbortAndClose
                ' flag is acted on whichever branch was taken.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub



#End Region

#Region "Content Panel and Grid"

        ''' <summary>
        ''' Initialises the grid on first use, then reloads only when needed: reload happens if the
        ''' configuration is not yet initialised, the grid is dirty, or Grid_DATA is not valid; for
        ''' example an initialised screen with a clean grid and valid data skips the reload.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse
                Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()

                'only obey card read permission when grid has been populated
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Button names not listed here are ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    'view the associated client receipt screen

                    Case "GRID_VIEWCLIENTRECEIPTBUTTON"
                        ' Rows with no voucher number open nothing.
                        If row.Value(Fields.Grid_Columns.VoucherNo) Is Nothing Then
                            Exit Sub
                        End If
                        ' The receipt list is filtered by this row's order date time as its start
                        ' date and by its voucher number.
                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ClientReceipt.List.Configuration), New QUAVIRA.Main.Screens.ClientReceipt.List.SpawnParameters() With {
                            .DateFrom = row.Value(Fields.Grid_Columns.OrderDateTime),
                            .VoucherNo = row.Value(Fields.Grid_Columns.VoucherNo)
                            }, False)

                    'open the sales order details screen
                    Case "GRID_EDITSALESORDERBUTTON"
                        ' The guard checks the voucher number, while the screen opened below is
                        ' keyed by the row's SalesOrderID.
                        If row.Value(Fields.Grid_Columns.VoucherNo) Is Nothing Then
                            Exit Sub
                        End If
                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters() With
                            {
                            .SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
                            }, False)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Opens the sales order when the edit button is Enabled, or when its permission is
        ''' IsDataAction while the button itself is neither a data action nor modal; any other
        ''' permission leaves the double-click with no effect.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            'row double click simulates an edit button click when the action is enabled and not set to be shown as a dialog

            With _cfg.Fields
                If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse
                    (Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.IsDataAction AndAlso
                     Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction AndAlso
                     Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then

                    Me.Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region "Filter Button"

        ''' <summary>
        ''' Clearing the cached item forces new data on the next grid refresh, so the filters now
        ''' shown are applied.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                'clear the cached grids
                Grid_DATA.CacheItem = Nothing

                'hide the filter panel
                _cfg.IsFilterButtonClicked = True
                ' The flag is set before Refresh so Refresh sees the filter as applied.
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region "Clear Filter Button"

        ''' <summary>
        ''' Resets the screen to its default filters: no client, empty voucher numbers and both
        ''' checkboxes checked.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Spawn parameters are replaced as well, so filters passed in when the screen was
            ' opened do not come back on the next refresh.
            With _cfg.Fields
                'clear the cached grids
                Grid_DATA.CacheItem = Nothing

                'clear the accumulated spawn parameters
                _cfg.SpawnParameters = New SpawnParameters()

                'clear the filter fields
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .VoucherNoFilterTextBox.Value = Nothing
                .WooCommerceVoucherNoFilterTextBox.Value = Nothing
                .HasValueRemainingFilterCheckBox.IsChecked = True
                .IsDispatchedFilterCheckBox.IsChecked = True


                ' The flag is cleared before Refresh so the screen is refreshed as unfiltered.
                _cfg.IsFilterButtonClicked = False
                'refresh the filter panel
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region "Collapse Filter Button"

        ''' <summary>
        ''' After collapsing, focus moves into the first child of the content panel; that panel must
        ''' have at least one child control, because Controls.Item(0) throws on an empty collection.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'collapse the filter panel
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            'select the first tab in next control on the screen window after the filter panel ie: the content panel tab
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls.Item(0), True)
        End Sub
        ''' <summary>
        ''' Expands the panel and puts focus on the first filter so the user can type at once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'expand the filter panel
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            'select the first filter control
            _cfg.SelectFirstFilter()
        End Sub

#End Region
#Region "Client ID Filter Selector"

        ''' <summary>
        ''' Has no Try block of its own, so errors from the dialog or the casts below go to the
        ''' caller.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                'open the client selector dialog
                Dim screenResult As ScreenResult =
                    CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration),
                        New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters() With {.ClientID = Nothing})

                ' A cancelled dialog leaves both the stored client ID and the displayed name
                ' unchanged.
                If screenResult.Result = DialogResult.Cancel Then
                    'user aborted screen
                Else
                    'update the client id filter data field
                    .ClientID = DirectCast(screenResult.Fields, Client.Selector.Fields).ClientID

                    ' The ID is kept in Fields.ClientID for the report and the grid, while the
                    ' selector box shows only the name; DirectCast throws if the dialog's Fields
                    ' is not the client selector's Fields type.
                    .ClientIDFilterSelector.Value = DirectCast(screenResult.Fields, Client.Selector.Fields).ClientName
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shared pattern of every filter change handler: enable the filter button only when
        ''' DataBinder.Filters_IsValid, drop the cached grid data, hide results once initialised,
        ''' then RefreshState.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Update the filter button permission
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' ModalPermissionType is the layer changed here, so other permission
                        ' layers on the filter button are left as they are.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'reset the grid
                    Grid_DATA.CacheItem = Nothing

                    'hide the content panel
                    If _cfg.IsInitialised Then
                        ' Before the configuration is initialised the flag and panel are left
                        ' untouched; afterwards, results from the old filters are hidden until
                        ' Filter is pressed again.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)


                    End If
                    'refresh the screen state
                    RefreshState()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Filter TextBoxes, Checkboxes and Selector Textchanged Events"

        Public Sub VoucherNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Update the filter button permission
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' The two voucher number filters exclude each other: a value here clears the
                    ' WooCommerce voucher number. If that clear raises the other box's handler,
                    ' its Value is then Nothing, so it does not clear this box back.
                    If .VoucherNoFilterTextBox.Value IsNot Nothing Then
                        .WooCommerceVoucherNoFilterTextBox.Value = Nothing
                    End If

                    'reset the grid
                    Grid_DATA.CacheItem = Nothing

                    'hide the content panel
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If
                    'refresh the screen state
                    RefreshState()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub WooCommerceVoucherNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Update the filter button permission
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Mirror of the voucher number handler: a WooCommerce voucher number clears
                    ' the plain voucher number.
                    If .WooCommerceVoucherNoFilterTextBox.Value IsNot Nothing Then
                        .VoucherNoFilterTextBox.Value = Nothing
                    End If

                    'reset the grid
                    Grid_DATA.CacheItem = Nothing

                    'hide the content panel
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If
                    'refresh the screen state
                    RefreshState()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the client selector handler; each toggle discards cached data, so export
        ''' stays disabled until new data is loaded.
        ''' </summary>
        Public Sub HasValueRemainingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Update the filter button permission
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'reset the grid
                    Grid_DATA.CacheItem = Nothing

                    'hide the content panel
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    'refresh the screen state
                    RefreshState()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the value remaining handler, applied to the dispatched checkbox.
        ''' </summary>
        Public Sub IsDispatchedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Update the filter button permission
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'reset the grid
                    Grid_DATA.CacheItem = Nothing

                    'hide the content panel
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    'refresh the screen state
                    RefreshState()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Checks the typed voucher number against the box's own MinValue and MaxValue when focus
        ''' leaves, and clears a value outside that range after telling the user.
        ''' </summary>
        Public Sub VoucherNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                If (.VoucherNoFilterTextBox.Value IsNot Nothing) AndAlso (.VoucherNoFilterTextBox.Value < .VoucherNoFilterTextBox.MinValue) Then
                    ' The custom format of only # digits prints the bound as a whole number with
                    ' no group separators; for example a MinValue of 1 gives "cannot be less than
                    ' 1".
                    MessageBoxHelper.ShowOK(String.Format("'Voucher No' cannot be less than {0:#################}", .VoucherNoFilterTextBox.MinValue), False)
                    .VoucherNoFilterTextBox.Value = Nothing
                End If

                ' The first check may already have cleared the value, and the IsNot Nothing guard
                ' then skips this one, so at most one message appears.
                If (.VoucherNoFilterTextBox.Value IsNot Nothing) AndAlso (.VoucherNoFilterTextBox.Value > .VoucherNoFilterTextBox.MaxValue) Then
                    MessageBoxHelper.ShowOK(String.Format("'Voucher No' cannot be greater than {0:#################}", .VoucherNoFilterTextBox.MaxValue), False)
                    .VoucherNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

#End Region

#Region "States Logic"

        'enumeration of screen states
        Protected Function GetState() As State
            ' The single Boolean passed to State is True when nothing is cached or the cached Data
            ' counts as empty under GeneralHelpers.IsEmpty, for example just after any filter
            ' change clears the cache.
            With _cfg.Fields
                'determine screen state
                Return New State(
                                Grid_DATA.CacheItem Is Nothing OrElse
                                QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

#End Region

#Region "Refresh State"

        ''' <summary>
        ''' Recomputes the State and reapplies the export and grid tab permissions; filter handlers
        ''' call it after every change.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    'set state
                    _CurrentState = GetState()

                    'reset control permissions states
                    .GridTab.ControlPermissions.ResetState()
                    ' ResetState runs before the state-based permission is set and
                    ' ApplyPermissionType only after, so the applied permission reflects this
                    ' call's State.
                    .ExportReportButton.ControlPermissions.ResetState()

                    'set control permission states based on the current screen state

                    If CurrentState.HasNoGridData Then
                        ' Only the export button depends on the State; the grid tab is reset and
                        ' reapplied but gets no state-based permission here.
                        .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    'apply the permissions
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch CSEx As ScreenDataException
                _cfg.SetAbortAndClose(CSEx.ErrorType, CSEx.Message, , CSEx.ParameterText, CSEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.Unknown, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


    End Class




End Namespace
