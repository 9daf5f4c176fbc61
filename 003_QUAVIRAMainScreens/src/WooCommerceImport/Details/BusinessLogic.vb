' Handles the events of a screen that lists web-order import log rows on its Main tab and event
' log entries on a second tab, with a filter panel beside them. All state is reached through the
' shared Configuration: its Fields, its DataBinder, its CustomMethods, and flags such as
' IsInitialised and IsFilterButtonClicked. Changing any filter clears both grids' cached data and
' hides the content panel until Filter is pressed, and Filter and Clear then call Refresh. Grid
' edits go through Main_RefreshControlPermissions, which locks navigation and filters while there
' are unsaved changes and turns Save and Cancel on or off. Keyboard shortcuts call the same click
' handlers, and several handlers send unexpected exceptions to SetAbortAndClose and the main
' form's critical-error path.
Imports CloudStreet.WinForms.Helpers

Namespace WooCommerceImport.Details

    Public Class BusinessLogic
        ''' <summary>
        ''' The screen's shared Configuration, set once in the constructor. Every handler reads and
        ''' writes screen state through it rather than keeping its own copies, apart from
        ''' previousIsDirty.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The caller supplies the Configuration whose Fields, DataBinder and CustomMethods the
        ''' handlers below use; none of the handlers checks it for Nothing.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region " Tab Change Events "

        ''' <summary>
        ''' When a tab is changed, this is called to refresh the config
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Refresh reloads the screen, so each tab switch reruns the grid refresh checks in
            ' RefreshGrids_MainTab or RefreshGrids_EventLog_WooCommerceTab.
            _cfg.Refresh()
        End Sub

#End Region

#Region " Toolbar Button Click & Keydown Events "

        ''' <summary>
        ''' Import work is handed to the CustomMethods object, which returns a result that may carry
        ''' a message for the user.
        ''' </summary>
        Public Sub ImportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The result is stored on the Configuration, so other code can read the last
                    ' custom method result after this handler returns.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ImportButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Catch ex As Exception
                    ' Exceptions from the custom method are logged and swallowed here, so a failed
                    ' import leaves the screen open instead of taking the abort-and-close path
                    ' used by KeyDown.
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Maps shortcut keys to the screen's buttons. F12, F11 and F4 only move focus or
        ''' highlight, while Alt+S, Alt+C, Alt+F and Alt+L also run the button's handler, and only
        ''' when that button's current permission is Edit.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F12 Then

                        ' F12 only moves focus to Save, and only on the Main tab, because Save and
                        ' Cancel belong to that tab.
                        If .Fields.Tabs.SelectedTab = ScreenTabs.Main Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If

                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        ' The Alt shortcuts run only when the button is Edit and the Main tab is
                        ' selected. F12 and F11 only move focus to Save or Cancel without running
                        ' them. Since "=" binds tighter than And, this reads as e.Alt And (KeyCode
                        ' = S).
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            If .Fields.Tabs.SelectedTab = ScreenTabs.Main Then
                                _cfg.Fields.MainSaveButton.Select()
                                ' Save is called directly with Nothing for sender and e.
                                ' MainSaveButton_Click checks the Save button's permission again
                                ' before it writes anything.
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        If .Fields.Tabs.SelectedTab = ScreenTabs.Main Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If

                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            If .Fields.Tabs.SelectedTab = ScreenTabs.Main Then
                                _cfg.Fields.MainCancelButton.Select()
                                ' Cancel works like Alt+S: focus moves to the button first, then
                                ' CancelButton_Click reloads the screen and drops unsaved edits.
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If

                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A width of zero for the expanded filter column means the filter panel is
                        ' collapsed, so F4 highlights the Expand button; otherwise it highlights
                        ' Collapse.
                        If MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf (e.Alt And e.KeyCode = Keys.F) Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            ' Alt+F checks no tab, unlike Alt+S and Alt+C. The Filter button's
                            ' permission is the only gate, and Main_RefreshControlPermissions sets
                            ' that to Dependency while edits are unsaved.
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            ' Alt+L clears the filters the same way as the Clear button, gated
                            ' only by the Clear button's permission.
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and all of them are passed on so the abort shows those details.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as a non-data error, with the exception object
                ' itself passed instead of a message.
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.NonDataException, Nothing, ex)
            Finally
                ' Finally also runs after a caught exception, so the critical-error path is taken
                ' whenever IsAbortAndClose is set when this handler ends.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#Region " Display Grid - Refresh  "

        ''' <summary>
        ''' Initialises the log grid on first use, then reloads it only when needed. Each later call
        ''' sets the grid's dependency permission to Modal again.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.WooCommerceImport_LogGrid.IsInitialised Then _cfg.Fields.WooCommerceImport_LogGrid.Initialise()
            ' Reload when the screen is not yet initialised, when the grid has unsaved edits, or
            ' when the cached data reports itself invalid. Example: initialised, grid clean and
            ' cache valid gives Not (True AndAlso True) OrElse False, which is False, so the cache
            ' is reused.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.WooCommerceImport_LogGrid.IsDirty) OrElse Not WooCommerceImport_LogGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_WooCommerceImport_LogGrid()
                _cfg.Fields.WooCommerceImport_LogGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal
            End If
        End Sub

        Public Sub RefreshGrids_EventLog_WooCommerceTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.EventLog_WooCommerceGrid.IsInitialised Then _cfg.Fields.EventLog_WooCommerceGrid.Initialise()
            ' Same rule as the Main tab, applied to the event log grid and its own cache.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.EventLog_WooCommerceGrid.IsDirty) OrElse Not EventLog_WooCommerceGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_EventLog_WooCommerceGrid()
                _cfg.Fields.EventLog_WooCommerceGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal
            End If
        End Sub

#End Region

#Region " Grid  Events "

        Public Sub WooCommerceImport_LogGrid_GridChanged(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Stores the row's validity in its hidden ISVALID column.
            ' WooCommerceImport_LogGrid_IsValid later scans that column across all rows to decide
            ' whether Save may be enabled.
            If row IsNot Nothing Then row.Value(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ISVALID) = WooCommerceImport_LogGrid_RowIsValid(row)

            ' Every grid change recalculates permissions, so Save and Cancel follow the dirty and
            ' valid state straight after each edit.
            Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.GridChanged, _cfg.Fields.WooCommerceImport_LogGrid.Name)
        End Sub

        ''' <summary>
        ''' Sends each grid action button, identified by its name string, to its screen or dialog. A
        ''' button name that is not listed does nothing.
        ''' </summary>
        Public Sub WooCommerceImport_LogGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "WOOCOMMERCEIMPORT_LOGGRID_EDITSALESORDERBUTTON"
                        ' Rows without a LogID, such as a new unsaved row, are ignored before any
                        ' screen opens.
                        If row.Value(Fields.WooCommerceImport_LogGrid_Columns.LogID) Is Nothing Then Exit Sub
                        ' OpenScreen opens the sales order details screen without waiting for a
                        ' result, so this grid is not refreshed afterwards.
                        MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.SalesOrderID)})

                    Case "WOOCOMMERCEIMPORT_LOGGRID_ADDSALESORDERBUTTON"
                        If row.Value(Fields.WooCommerceImport_LogGrid_Columns.LogID) Is Nothing Then Exit Sub
                        ' The new sales order editor is pre-filled from the log row: the client,
                        ' the dispatch and sale locations, and the web order's ID and number.
                        Dim result = MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrder.Editor.Configuration),
                                                         New QUAVIRA.Main.Screens.SalesOrder.Editor.SpawnParameters With
                                                             {
                                                                  .ClientID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.ClientID),
                                                                  .DispatchLocationID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.DispatchLocationID),
                                                                  .SaleLocationID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.SaleLocationID),
                                                                  .WooCommerceID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.SalesOrderWooCommerceID),
                                                                  .WooCommerceNo = row.Value(Fields.WooCommerceImport_LogGrid_Columns.SalesOrderWooCommerceNo)
                                                             })
                        ' The screen is refreshed after any result except Cancel, and also after a
                        ' Cancel that reported a row-version validation, because in both cases the
                        ' stored data may have changed.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

                    Case "WOOCOMMERCEIMPORT_LOGGRID_EDITCLIENTBUTTON"
                        If row.Value(Fields.WooCommerceImport_LogGrid_Columns.LogID) Is Nothing Then Exit Sub
                        MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Client.Details.Configuration), New QUAVIRA.Main.Screens.Client.Details.SpawnParameters With {.ClientID = row.Value(Fields.WooCommerceImport_LogGrid_Columns.ClientID)})

                    Case "WOOCOMMERCEIMPORT_LOGGRID_ERRORMESSAGEBUTTON"
                        Try
                            ' The error-message button is handled by a custom method, with the
                            ' same catch-and-log pattern as the Import button.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.WooCommerceImport_LogGrid_ErrorMessageButton_Click(sender, row)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex)
                        End Try

                End Select
            End With
        End Sub

        Public Sub EventLog_WooCommerceGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON"
                        If row.Value(Fields.EventLog_WooCommerceGrid_Columns.EventLogID) Is Nothing Then Exit Sub
                        ' The event log editor opens as a dialog, and its result decides whether
                        ' to refresh, using the same rule as the add-sales-order dialog.
                        Dim result = MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.EventLog.Editor.Configuration), New QUAVIRA.Main.Screens.EventLog.Editor.SpawnParameters With {.EventLogID = row.Value(Fields.EventLog_WooCommerceGrid_Columns.EventLogID)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Shows a row's error text when the error-button column is clicked on a row whose error
        ''' flag is set. Clicks in any other column do nothing.
        ''' </summary>
        Friend Sub WooCommerceImport_LogGrid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' AndAlso reads the error flag only after the column check passes. The flag value
                ' is used directly as the condition.
                If column.Equals(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT))
                    Else
                        ' A flagged row whose error text is empty still gets a message, so the
                        ' click never does nothing without telling the user.
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        Friend Sub WooCommerceImport_LogGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                ''' If the edit action is available and the row has a sales order, open the sales order
                If (Fields.WooCommerceImport_LogGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
                    (Fields.WooCommerceImport_LogGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso
                     Not Fields.WooCommerceImport_LogGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso
                     Not Fields.WooCommerceImport_LogGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) AndAlso _
                    row.Value(Fields.WooCommerceImport_LogGrid_Columns.HasSalesOrder) Then

                    ' Double-click reuses the Edit Sales Order button path, so the LogID guard in
                    ' WooCommerceImport_LogGrid_ButtonClick still applies. Only the first
                    ' drop-down menu item's permission is checked here.
                    WooCommerceImport_LogGrid_ButtonClick(sender, "WOOCOMMERCEIMPORT_LOGGRID_EDITSALESORDERBUTTON", row)

                End If
            End With
        End Sub

        Friend Sub EventLog_WooCommerceGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Double-click opens the editor when its button is Edit, or when it is View and
                ' the button is neither a data action nor modal.
                If Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
                    (Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso
                     Not Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.IsDataAction AndAlso
                     Not Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.IsModal) Then
                    ' Goes through EventLog_WooCommerceGrid_ButtonClick, so the EventLogID guard
                    ' and the refresh-after-dialog rule are the same as for a button click.
                    EventLog_WooCommerceGrid_ButtonClick(sender, "EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON", row)

                End If
            End With
        End Sub

#End Region

#Region " Button Events "

        ''' <summary>
        ''' Checks that the date range is in order and then refreshes with both caches cleared.
        ''' Example: From 10/05 and To 01/05 shows the message and neither reloads nor sets
        ''' IsFilterButtonClicked.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim errorMessage As New List(Of String)

                ''''''' Validations
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
                    ' Messages are collected in a list and joined with new lines, so more checks
                    ' can report together in one box.
                    errorMessage.Add("'Web Order Date From' cannot be after 'Web Order Date To'")
                End If

                If errorMessage.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessage))
                Else
                    ' Both caches are cleared even though the event log tab may not be showing, so
                    ' either tab reloads with the new filter when it is next refreshed.
                    WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                    EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                    ' IsFilterButtonClicked is set before Refresh, so the refresh sees that the
                    ' user confirmed the current filter values.
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Resets the filters to their starting state and reloads. The caches are cleared first so
        ''' the refresh cannot show rows from the old filter.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ''Remove cached data
                WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                ' A new SpawnParameters object drops any filter values the screen was opened with,
                ' so they do not come back on later refreshes.
                EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                ''Reset filter options
                _cfg.SpawnParameters = New SpawnParameters()

                '' Clear the filter controls
                .SalesOrderWooCommerceNoFilterTextBox.Value = Nothing
                ' Both dates become empty, which means no date limit, so the From-after-To check
                ' in FilterButton_Click cannot fail right after a clear.
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                ' The current-error filter goes back to checked, not unchecked, as its starting
                ' state.
                .IsCurrentErrorFilterCheckBox.IsChecked = True

                ' IsFilterButtonClicked goes back to False, unlike FilterButton_Click, so the
                ' refresh runs as for a screen that has not been filtered yet.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel and then moves focus into the content area, so the keyboard
        ''' focus does not stay on a hidden filter control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' The content panel is looked up by its id and cast to a TableLayoutPanel; focus moves
            ' forward from its first child control.
            _cfg.SelectNextControl(CType(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), Control), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' After expanding, focus goes to the first filter control so the user can type
            ' straight away.
            MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region " Filter Control Events "

        ''' <summary>
        ''' The four filter change handlers share one body. Each one updates the Filter button
        ''' permission, clears both caches and, once the screen is initialised, hides the content
        ''' until Filter is pressed again.
        ''' </summary>
        Public Sub SalesOrderWooCommerceNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Filter becomes Edit only when DataBinder.Filters_IsValid passes; otherwise
                    ' it drops to Dependency until the inputs are valid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Dependency
                    End If

                    '' Invalidate all data
                    WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                    EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                    ' During initial load, filter values are set without hiding the content panel
                    ' or resetting IsFilterButtonClicked.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False '' Indicate the filter button is not clicked
                        ' The grids stay hidden rather than showing rows that no longer match the
                        ' filter inputs.
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.NonDataException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Same steps as the web order number handler, for the From date.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Dependency
                    End If

                    '' Invalidate all data
                    WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                    EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False '' Indicate the filter button is not clicked
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.NonDataException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Same steps as the web order number handler, for the To date.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Dependency
                    End If

                    '' Invalidate all data
                    WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                    EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False '' Indicate the filter button is not clicked
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.NonDataException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IsCurrentErrorFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Same steps as the web order number handler, for the current-error checkbox.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Dependency
                    End If

                    '' Invalidate all data
                    WooCommerceImport_LogGrid_DATA.CacheItem = Nothing
                    EventLog_WooCommerceGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False '' Indicate the filter button is not clicked
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.NonDataException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Checks the web order number against the text box's own bounds when focus leaves it, and
        ''' clears the box if it is out of range.
        ''' </summary>
        Public Sub SalesOrderWooCommerceNoFilterTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                '' Validate web order no
                If Not .SalesOrderWooCommerceNoFilterTextBox.Value Is Nothing Then
                    ''Validate Min Value
                    If .SalesOrderWooCommerceNoFilterTextBox.Value < .SalesOrderWooCommerceNoFilterTextBox.MinValue Then
                        ' The format pattern of # characters prints the bound as whole digits with
                        ' no group separators.
                        MessageBoxHelper.ShowOK(String.Format("'Web Order No' cannot be less than {0:#################}", .SalesOrderWooCommerceNoFilterTextBox.MinValue))
                        ' Clearing the value here makes the maximum check below skip, so at most
                        ' one message appears for each leave.
                        .SalesOrderWooCommerceNoFilterTextBox.Value = Nothing
                    End If

                End If

                ''Validate Max Value
                If Not .SalesOrderWooCommerceNoFilterTextBox.Value Is Nothing Then
                    If .SalesOrderWooCommerceNoFilterTextBox.Value > .SalesOrderWooCommerceNoFilterTextBox.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Web Order No' cannot be greater than {0:#################}", .SalesOrderWooCommerceNoFilterTextBox.MaxValue))
                        .SalesOrderWooCommerceNoFilterTextBox.Value = Nothing
                    End If
                End If
            End With
        End Sub

        Public Sub DateFromFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' A date before the picker's minimum is reported and cleared. A cleared value then
                ' skips the maximum check on the next line.
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then ''' clear the date
                    ' The dd/MM/yyyy pattern prints day, month and year with the current culture's
                    ' date separator. Example: a minimum of 1 March 2020 shows as 01/03/2020 when
                    ' the separator is a slash.
                    MessageBoxHelper.ShowOK(String.Format("'Web Order Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If

                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then ''' clear the date
                    MessageBoxHelper.ShowOK(String.Format("'Web Order Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        Public Sub DateToFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Same bound checks for the To date, using that picker's own minimum and maximum.
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then ''' clear the date
                    MessageBoxHelper.ShowOK(String.Format("'Web Order Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If

                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then ''' clear the date
                    MessageBoxHelper.ShowOK(String.Format("'Web Order Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
#End Region

#Region " Screen Validation & Screen Level Check  "

        ''' <summary>
        ''' The dirty state last applied by Main_RefreshControlPermissions. It is held per
        ''' BusinessLogic instance, and nothing else here changes it.
        ''' </summary>
        Private previousIsDirty As Boolean

        ''' <summary>
        ''' This just sets if the SAVE and CANCEL buttons will appear to the user
        ''' it is linked to the control permission dependency for these buttons
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, _
                Optional ByVal gridName As String = Nothing)

            ' Filled only when the dirty state changes, and then used for navigation, the filter
            ' inputs and the grid drop-down.
            Dim permissionType As Security.PermissionType
            ' A stricter level for buttons that would throw away or replace unsaved data:
            ' Dependency while dirty, Edit when clean.
            Dim modalPermissionType As Security.PermissionType

            With _cfg.Fields

                '' Check if screen is in modification
                Dim screenIsDirty As Boolean = _cfg.DataBinder.IsDirty

                '' Check main screen grid
                If _cfg.Fields.WooCommerceImport_LogGrid.IsDirty Then screenIsDirty = True

                '' Make sure the save button is not enabled when the grid is invalid
                Dim screenIsValid As Boolean = True
                ' Validity is checked on every call, not only when dirty changes, because one edit
                ' can make a row invalid without changing the dirty state.
                If Not WooCommerceImport_LogGrid_IsValid() Then screenIsValid = False

                ' previousIsDirty holds the dirty state applied on the previous call and starts False, so this
                ' block runs only when that state flips. Menus, tabs, filters and other windows
                ' are switched once per change, not on every grid edit.
                If screenIsDirty <> previousIsDirty Then
                    previousIsDirty = screenIsDirty
                    ' The main form's IsModal follows the dirty state, along with the window and
                    ' menu permissions set below.
                    MainForm.IsModal = screenIsDirty

                    ' While there are unsaved changes, navigation, other windows and filter inputs
                    ' drop to View, and the filter, clear and import buttons drop to Dependency,
                    ' so the user has to save or cancel first. A clean screen sets them back to
                    ' Edit, as the buttons.
                    If screenIsDirty Then
                        permissionType = Security.PermissionType.View
                        modalPermissionType = Security.PermissionType.Dependency
                    Else
                        permissionType = Security.PermissionType.Edit
                        modalPermissionType = Security.PermissionType.Edit
                    End If

                    ' The main form's other open windows go to the same level, so while edits are
                    ' unsaved they drop to View and the user cannot leave the screen without
                    ' saving or cancelling.
                    MainForm.SetNonActiveWindows(permissionType)

                    MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                    MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                    '' Set all the other screen tab buttons to the permission level
                    SetScreenTabModalPermissionType(ScreenTabs.Main, permissionType)

                    .SalesOrderWooCommerceNoFilterTextBox.ControlPermissions.ModalPermissionType = permissionType
                    .DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = permissionType
                    .DateToFilterDatePicker.ControlPermissions.ModalPermissionType = permissionType
                    .IsCurrentErrorFilterCheckBox.ControlPermissions.ModalPermissionType = permissionType

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ImportButton.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' The grid's action drop-down drops to View while dirty, so it follows the
                    ' same level as navigation.
                    Fields.WooCommerceImport_LogGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = permissionType

                End If

                ' Save is offered only when there are changes and every row is valid. Example:
                ' dirty with one invalid row gives Dependency, so Alt+S and the button both stop
                ' at the permission check.
                If screenIsDirty AndAlso screenIsValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Dependency
                End If

                If screenIsDirty Then
                    ' Cancel needs only unsaved changes, so the user can always throw away edits
                    ' that are invalid.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Dependency
                End If

                ' The grid applies its permission types after the changes above.
                .WooCommerceImport_LogGrid.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Sets the modal level on every screen tab except the one named. Example: excluding Main
        ''' changes only the event log tab, and excluding the event log tab changes only Main.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As CloudStreet.WinForms.Security.PermissionType)

            With _cfg.Fields
                If excludeScreenTab <> ScreenTabs.Main Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> ScreenTabs.EventLog_WooCommerce Then .EventLog_WooCommerceTab.ControlPermissions.ModalPermissionType = permissionType

            End With
        End Sub

        ''' <summary>
        ''' Validation for the grid (uses client side data only)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function WooCommerceImport_LogGrid_IsValid() As Boolean
            With _cfg.Fields
                ' A grid in Dependency, or one with no data loaded, counts as valid, so Save is
                ' not blocked before the grid has been used.
                If .WooCommerceImport_LogGrid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Dependency OrElse .WooCommerceImport_LogGrid.Data Is Nothing Then Return True

                ' Check whether any rows are invalid
                Dim hasInvalidRows As Boolean = .WooCommerceImport_LogGrid.Data.AsEnumerable().Any(Function(row As DataRow) Not row.Field(Of Boolean?)(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ISVALID.ColumnName))

                ' One row whose ISVALID flag is False is enough to make the whole grid invalid.
                If hasInvalidRows Then
                    Return False
                Else
                    If .WooCommerceImport_LogGrid.IsDirty Then
                        ' With no flagged rows, a dirty grid also checks its current row, so a
                        ' missing current row makes the grid invalid.
                        Return WooCommerceImport_LogGrid_RowIsValid(.WooCommerceImport_LogGrid.CurrentRow(True))
                    Else
                        Return True
                    End If
                End If
            End With
        End Function

        ''' <summary>
        ''' A row counts as invalid only when it is Nothing; any real row passes.
        ''' </summary>
        Public Function WooCommerceImport_LogGrid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' Saves the log grid through the DataBinder. A full success reloads the screen; a failure
        ''' reloads only the grid and shows how many records failed.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim isValidationSuccess As Boolean = True
            Dim isSaveSuccess As Boolean = True

            Dim hasPartialSuccess As Boolean = False

            ''Return if you dont have Save permission
            With _cfg.Fields

                ' This permission check makes the method safe to call from Alt+S. The Save button
                ' is Edit only when the screen is dirty and valid.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then Exit Sub

                ''VALIDATION PHASE
                If isValidationSuccess Then

                    ''SAVING PHASE
                    If isSaveSuccess Then isSaveSuccess = _cfg.DataBinder.WooCommerceImport_LogGrid_Save()

                    ''' Set partial save success
                    If .WooCommerceImport_LogGrid.IsPartialSuccess Then hasPartialSuccess = True

                    ''' Set the save error messages
                    If .WooCommerceImport_LogGrid.HasError Then
                        ' Example: with ErrorCount 2 the message starts "2 record(s) could not be
                        ' saved." and points the user to the red error icons in the grid.
                        .WooCommerceImport_LogGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .WooCommerceImport_LogGrid.ErrorCount)
                    Else
                        ' Set error message to nothing
                        .WooCommerceImport_LogGrid.SaveErrorMessage = Nothing
                    End If

                End If

                ' Full success refreshes the whole screen, which also resets the dirty state and
                ' the permissions that depend on it.
                If isValidationSuccess And isSaveSuccess Then
                    ' Refresh runs only after a successful save, so the grid is reloaded from the
                    ' DataBinder's stored data.
                    _cfg.Refresh()

                ElseIf isValidationSuccess Then
                    ''' Error occurred on save, refresh grid
                    _cfg.DataBinder.Refresh_WooCommerceImport_LogGrid()

                    ''' Alert user of errors within grid
                    If .WooCommerceImport_LogGrid.HasError Then
                        MessageBoxHelper.ShowOK(.WooCommerceImport_LogGrid.SaveErrorMessage)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Cancel drops unsaved edits by reloading the screen, with no confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' After the reload the grid is no longer dirty, so the next permission refresh
                ' unlocks navigation and filters again.
                _cfg.Refresh()
            End With
        End Sub

#End Region

        ''' <summary>
        ''' When focus leaves the log grid while it is invalid, a new row that is current is
        ''' deleted, so a half-entered row is not left behind.
        ''' </summary>
        Friend Sub WooCommerceImport_LogGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ''Delete new row that is currently active
            With _cfg.Fields
                ' CurrentRow(False) is checked for Nothing before IsNewRow is read, so leaving an
                ' empty grid does not fail.
                If Not WooCommerceImport_LogGrid_IsValid() AndAlso .WooCommerceImport_LogGrid.CurrentRow(False) IsNot Nothing _
                    AndAlso .WooCommerceImport_LogGrid.CurrentRow(False).IsNewRow Then
                    .WooCommerceImport_LogGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

    End Class

End Namespace
