' Drives a client statement list screen by reacting to its filter panel, result grid, keyboard
' shortcuts and action buttons, reaching every control, the data binder and the screen lifecycle
' through the shared Configuration. Every filter-change handler follows the same steps: it enables
' or disables the Filter button from DataBinder.Filters_IsValid, discards the cached grid data,
' hides the content panel once the screen is initialised, and then calls RefreshState.
' RefreshState disables the Process and Export buttons whenever Grid_DATA holds no cached item, so
' those actions only become available after a filter run has loaded data. The Filter button
' validates the date range, drops the cache, marks IsFilterButtonClicked and asks the
' configuration to refresh. Handlers that can fail route exceptions into SetAbortAndClose, and
' their Finally block reports a critical screen error whenever the abort flag is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Cache
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Validation
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Reports.ClientStatementList.Excel

Namespace ClientStatement.List

    ''' <summary>
    ''' Holds no data of its own apart from the last computed State; everything else is read from or
    ''' written to the Configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen configuration that owns Fields, DataBinder, SpawnParameters, Refresh and the
        ''' abort flags; each handler works through it, so one BusinessLogic instance serves exactly
        ''' one screen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot rebuilt by each RefreshState call; it stays Nothing until RefreshState has run
        ''' at least once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Returns the last snapshot without recomputing it, so it can lag behind Grid_DATA until
        ''' RefreshState is called again.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; RefreshState must run before CurrentState returns
        ''' anything other than Nothing.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Actions"

        ''' <summary>
        ''' Opens the statement editor dialog with the current filter ClientID passed in, which is
        ''' Nothing after a filter clear. If a statement was created, it opens the details screen
        ''' for it, and the list itself is not refreshed here.
        ''' </summary>
        Public Sub ADDCLIENTSTATEMENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
                Dim newClientStatement As Editor.Fields = result.Fields
                ' Both tests are needed: a cancelled dialog opens nothing, and a non-cancelled
                ' result without a ClientStatementID means no statement exists to show.
                If result.Result <> DialogResult.Cancel AndAlso newClientStatement.ClientStatementID IsNot Nothing Then
                    MainForm.OpenScreen(GetType(ClientStatement.Details.Configuration), New ClientStatement.Details.SpawnParameters With {
                                        .ClientStatementID = newClientStatement.ClientStatementID}, False)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Hands the current filter selections to the process dialog so it starts from the same
        ''' criteria the list shows, then refreshes and restores focus depending on how the dialog
        ''' closed.
        ''' </summary>
        Public Sub ADDCLIENTSTATEMENT_PROCESSBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ClientStatement_Process.Editor.Configuration),
                                                                     New ClientStatement_Process.Editor.SpawnParameters With {.AccountManagerUID = _cfg.Fields.AccountManagerUIDFilterComboBox.SelectedValue,
                                                                                .ClientID = _cfg.Fields.ClientID,
                                                                                .ClientTypeID = _cfg.Fields.ClientTypeIDFilterComboBox.SelectedValue,
                                                                                .DBSearchText = _cfg.Fields.DBSearchTextFilterTextBox.Value,
                                                                                .DirectDebitScheduleTypeID = _cfg.Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue,
                                                                                .FromDate = _cfg.Fields.FromDateFilterDatePicker.Value,
                                                                                .HasPositiveStatementBalance = _cfg.Fields.HasPositiveStatementBalanceFilterCheckBox.IsChecked,
                                                                                .IsNotWWAgency = _cfg.Fields.IsNotWWAgencyFilterCheckBox.IsChecked,
                                                                                .IsWWAgency = _cfg.Fields.IsWWAgencyFilterCheckBox.IsChecked,
                                                                                .LastSaleLocationID = _cfg.Fields.LastSaleLocationIDFilterComboBox.SelectedValue,
                                                                                .ToDate = _cfg.Fields.ToDateFilterDatePicker.Value
                                                                            })
                ' A cancelled dialog that still reports HasRowVersionValidation also triggers a
                ' refresh, so the list is reloaded in that case as well as after any non-cancelled
                ' close.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
                ' Runs independently of the refresh above, so a cancel that carries the
                ' row-version flag both reloads the list and returns focus to the first filter.
                If result.Result = DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Goes through _cfg.BusinessLogic and ignores the Boolean result, because
        ''' GenerateAllStatements shows its own confirmation, error and success messages.
        ''' </summary>
        Public Sub GenerateAllStatementsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.GenerateAllStatements()
            End With
        End Sub

        ''' <summary>
        ''' Builds the Excel report from the same filter values the grid uses, including IsNotSent,
        ''' and opens it directly. A False return from OpenAsExcel shows the helper's ErrorMessage,
        ''' while exceptions are logged and shown to the user instead of closing the screen.
        ''' </summary>
        Public Sub ExportClientStatementListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    Dim rh As ReportHelper = New ReportHelper(New Report(.DBSearchTextFilterTextBox.Value, .ClientTypeIDFilterComboBox.SelectedValue,
                                                                    .ClientID, .AccountManagerUIDFilterComboBox.SelectedValue,
                                                                    .LastSaleLocationIDFilterComboBox.SelectedValue, .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue, .FromDateFilterDatePicker.Value,
                                                                    .ToDateFilterDatePicker.Value, .HasPositiveStatementBalanceFilterCheckBox.IsChecked, .IsWWAgencyFilterCheckBox.IsChecked, .IsNotWWAgencyFilterCheckBox.IsChecked, .IsNotSentFilterCheckBox.IsChecked))
                    If Not rh.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(rh.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                    Exit Sub
                End Try
            End With
        End Sub

#End Region

#Region "KeyDown"

        ''' <summary>
        ''' Handles screen-level shortcuts. F11 and Alt+C return at once so another handler can act
        ''' on them, F4 highlights whichever filter-panel toggle applies, and Alt+F and Alt+L act as
        ''' the Filter and Clear buttons.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F11 Then ' Pass this to the ControlBox.
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A width of 0 for the expanded filter panel column means the panel is
                        ' collapsed, so F4 points the user at Expand; otherwise it points at
                        ' Collapse.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut respects the button's current permission, so Alt+F does
                        ' nothing while the Filter button is disabled (for example when
                        ' Filters_IsValid is False). The button is selected before the handler
                        ' runs, as a mouse click would do.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Same rule as Alt+F: Clear only runs through the shortcut while its
                        ' button is enabled.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs after either catch branch and shows the critical error only when
                ' SetAbortAndClose has set the flag; the error is never reported from inside the
                ' Catch blocks themselves.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Initialises the grid on first use, then skips reloading when the screen is initialised,
        ''' the grid is not dirty and Grid_DATA is valid. Before initialisation it always reloads,
        ''' and every reload re-enables the grid through its dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End Sub

        ''' <summary>
        ''' Only the edit button column is handled; any other button name falls through and does
        ''' nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITCLIENTSTATEMENTBUTTON"
                        ' Rows with no ClientStatementID value are ignored, so the details screen
                        ' is never opened without an ID.
                        If row(Fields.Grid_Columns.ClientStatementID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(ClientStatement.Details.Configuration),
                                            New ClientStatement.Details.SpawnParameters With {.ClientStatementID = row(Fields.Grid_Columns.ClientStatementID)}, False)
                    Case Else
                        'do nothing
                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click behaves like the edit button only when that button would itself respond.
        ''' This is the case when it is fully enabled, or when it is read-only but is neither a data
        ''' action nor modal, so opening details for viewing is still allowed.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditClientStatementButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.Grid_Columns.EditClientStatementButton.ControlPermissions.CurrentPermissionType = PermissionType.DataReadonly _
                                AndAlso Not Fields.Grid_Columns.EditClientStatementButton.IsDataAction _
                                AndAlso Not Fields.Grid_Columns.EditClientStatementButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTSTATEMENTBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region "Filter"

        ''' <summary>
        ''' Blocks the run when both dates are set and From is later than To; for example, From
        ''' 10/05 and To 01/05 shows the message and returns with the cache untouched. Equal dates
        ''' pass, and the check is skipped if either date is empty.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim errorsList As New List(Of String)

                Dim fromDate As Date? = .FromDateFilterDatePicker.Value
                Dim toDate As Date? = .ToDateFilterDatePicker.Value
                If fromDate.HasValue And toDate.HasValue AndAlso fromDate > toDate Then
                    errorsList.Add("'From Date' cannot be after 'To Date'")
                End If
                If errorsList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsList), False)
                    Return
                End If

                ' Dropping the cache forces the refresh to query with the new filters. The click
                ' flag is set before Refresh so the refresh sees that the user asked for results.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Returns every filter to its default and reloads. SpawnParameters is replaced too,
        ''' discarding whatever the screen was opened with, and the click flag is reset before
        ''' Refresh, unlike in FilterButton_Click.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Clear caches.
                Grid_DATA.CacheItem = Nothing
                ' Reset the Spawn Parameters.
                _cfg.SpawnParameters = New SpawnParameters
                ' Clear all the filter values.
                .DBSearchTextFilterTextBox.Value = Nothing
                .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                ' The client filter is stored twice: ClientID holds the identifier and the
                ' selector shows the client name, so both must be cleared together.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                .LastSaleLocationIDFilterComboBox.SelectedValue = Nothing
                .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
                .FromDateFilterDatePicker.Value = Nothing
                .ToDateFilterDatePicker.Value = Nothing
                .HasPositiveStatementBalanceFilterCheckBox.IsChecked = False
                .IsWWAgencyFilterCheckBox.IsChecked = False
                ' After a clear, "not QUAVIRA agency" and "not sent" default to checked, and every
                ' other flag defaults to unchecked.
                .IsNotWWAgencyFilterCheckBox.IsChecked = True
                .IsNotSentFilterCheckBox.IsChecked = True
                ' Reset the state.
                _cfg.IsFilterButtonClicked = False
                ' Refresh the data.
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Moves focus to the first control in the content panel after collapsing; Controls(0)
        ''' requires that panel to hold at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter so typing can start at once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the client selector with no client preselected. Unless the dialog is cancelled,
        ''' the chosen ID goes into ClientID and the client name into the selector text, keeping the
        ''' pair consistent; cancelling leaves both unchanged.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
                If result.Result <> DialogResult.Cancel Then
                    Dim clientFieldsSelector As Client.Selector.Fields = result.Fields
                    .ClientID = clientFieldsSelector.ClientID
                    .ClientIDFilterSelector.Value = clientFieldsSelector.ClientName
                End If
            End With
        End Sub

        ''' <summary>
        ''' Search text change, using the shared filter-change steps: update the Filter button,
        ''' invalidate the cached results, hide stale content and recompute the button states.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    ' Sets only the modal permission layer, so the Filter button tracks whether
                    ' DataBinder currently accepts the filter values.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Any filter edit makes the loaded rows stale. With no cached item,
                    ' RefreshState disables Process and Export until Filter is pressed again, so
                    ' they cannot act on rows that no longer match the filters.
                    Grid_DATA.CacheItem = Nothing
                    ' Skipped before initialisation, so values assigned while the screen is
                    ' loading neither hide the content panel nor reset the click flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Client type change; same steps as the search text handler.
        ''' </summary>
        Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Client selector text change; same steps as the search text handler, so picking or
        ''' clearing a client invalidates the current results.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Account manager change; same steps as the search text handler.
        ''' </summary>
        Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Last sale location change; same steps as the search text handler.
        ''' </summary>
        Public Sub LastSaleLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Direct debit schedule type change; same steps as the search text handler.
        ''' </summary>
        Public Sub FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' From date change; same steps as the search text handler. Range limits are checked
        ''' separately when the picker loses focus.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' To date change; same steps as the search text handler.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Positive balance flag toggle; same steps as the search text handler.
        ''' </summary>
        Public Sub HasPositiveStatementBalanceFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' IsWWAgency flag toggle; same steps as the search text handler.
        ''' </summary>
        Public Sub IsWWAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' IsNotWWAgency flag toggle; same steps as the search text handler.
        ''' </summary>
        Public Sub IsNotWWAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Not-sent flag toggle; same steps as the search text handler. This flag is used by the
        ''' export, but it is not passed to the process dialog.
        ''' </summary>
        Public Sub IsNotSentFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Checks the typed From date against the picker's own MinValue and MaxValue when focus
        ''' leaves, and clears it after showing the bound. For example, with MinValue 01/01/2000,
        ''' entering 15/06/1999 shows "'From Date' cannot be before 01/01/2000" and empties the
        ''' field.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If

                ' If the first check cleared the value, HasValue is now False, so at most one
                ' message is shown per leave.
                If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then

                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
        ''' <summary>
        ''' Same bound checks as for the From date, applied to the To picker's own MinValue and
        ''' MaxValue.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue), False)
                    .ToDateFilterDatePicker.Value = Nothing
                End If

                If .ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then

                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue), False)
                    .ToDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

#End Region

#Region "Getters"

        ''' <summary>
        ''' The snapshot depends only on whether Grid_DATA has a cached item; no cached item means
        ''' there is no loaded result set to act on.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing)
            End With
        End Function

#End Region

#Region "State"

        ''' <summary>
        ''' Recomputes the snapshot and reapplies control permissions. The three controls are reset
        ''' first so that a Disabled state from a previous call does not stick once data is cached
        ''' again, then Process and Export are disabled while the grid has no cache, and finally the
        ''' permissions are applied.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    ' Built first so that CurrentState and the permissions applied below come from
                    ' the same reading of Grid_DATA.
                    _currentState = GetState()


                    ' The grid tab is reset and reapplied without a new state value, so only its
                    ' other permission layers take effect.
                    .GridTab.ControlPermissions.ResetState()
                    .AddClientStatement_ProcessButton.ControlPermissions.ResetState()

                    .ExportClientStatementListButton.ControlPermissions.ResetState()

                    ' Set the state.
                    If _currentState.HasInvalidGrid Then
                        .AddClientStatement_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Set the state.
                    If _currentState.HasInvalidGrid Then
                        .ExportClientStatementListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Applying must come after every state value has been set; otherwise the
                    ' controls would show the reset state instead of the disabled one.
                    .AddClientStatement_ProcessButton.ControlPermissions.ApplyPermissionType()
                    .ExportClientStatementListButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unspecified, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region


        ''' <summary>
        ''' Asks for confirmation and returns False without calling the data layer if the answer is
        ''' No. It then runs statement generation once, shows any failure message, reloads the
        ''' screen whatever the outcome, and reports success only when the call succeeded.
        ''' </summary>
        Friend Function GenerateAllStatements() As Boolean

            With _cfg.Fields

                Dim message As String = "Are you sure you want to generate new Client Statements for all Clients with outstanding balances?"

                If Not String.IsNullOrEmpty(message) Then
                    ' The prompt text is a fixed literal, so the confirmation is shown on every
                    ' call, and only an explicit No stops the run.
                    Dim answer As DialogResult = MessageBoxHelper.ShowYesNo(message, False)
                    If answer = DialogResult.No Then Return False
                End If

                Dim result As ProcResult
                Dim success As Boolean = True

                ' Calls the generation procedure with both arguments Nothing; its ProcResult is
                ' the only source of success and error details.
                result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_Generate.Execute(Nothing, Nothing)

                If Not result.Success Then

                    success = False

                    ' Only results flagged IsNotValidation are logged; validation failures are
                    ' shown to the user but not written to the log.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

                End If

                ' Runs whether or not generation succeeded, so the list is reloaded in both cases
                ' before any success message appears.
                _cfg.Refresh()

                If success Then MessageBoxHelper.ShowOK("Client Statement(s) have been generated", False)

                Return success

            End With

        End Function

    End Class

End Namespace
