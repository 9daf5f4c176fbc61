' Drives the client receipt allocation list screen: it handles filter edits, keyboard shortcuts,
' grid row actions, save and cancel, and the Excel export, and keeps control permissions in step
' with the data. Filter changes clear Grid_DATA's cached item, reset IsFilterButtonClicked and
' hide the content panel; the filter button sets the flag again and calls the configuration's
' Refresh to reload. Grid edits pass through Grid_GridChanged, which stores each row's validity
' and then calls Grid_RefreshControlPermissions to move the main form into or out of a modal,
' unsaved-data mode. RefreshState builds a State from whether any grid data is cached and hides
' the export button when there is none. Several handlers send exceptions to the configuration's
' abort-and-close path, which then raises a critical screen error.
Imports CloudStreet.Classes
Imports CloudStreet.Constants.MainForm
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports Newtonsoft.Json
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.ClientReceipt_Allocation.List.ScreenClasses

Namespace ClientReceipt_Allocation.List

Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration passed in by the constructor; every handler reaches the controls
    ''' through its Fields, the data layer through DataBinder, and reloads through Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last State built by RefreshState; it stays Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the Excel report from the current filter values: client, payment method, location,
    ''' date range and the two agency check boxes, in that order. A report that fails to open
    ''' reports its own ErrorMessage. A CacheItemException shows its user-facing message. Any other
    ''' exception is logged and shown with a fixed prefix. Nothing here reloads the grid or changes
    ''' permissions.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Try
                Dim report As New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.ClientReceiptAllocations.Excel.Report _
                                                                            (.ClientID, .PaymentMethodIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .IsWWAgencyFilterCheckBox.IsChecked.Value, .IsNotWWAgencyFilterCheckBox.IsChecked.Value))

                If Not report.OpenAsExcel() Then
                    MessageBoxHelper.ShowOK(report.ErrorMessage)
                End If
            Catch ex As CacheItemException
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Exit Sub
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen. F12 and F11 only move focus to Save or Cancel. Alt+S and
    ''' Alt+C also run the click handler, but only while the button's current permission is Enabled
    ''' and the Grid tab is selected. Alt+F and Alt+L run Filter and Clear under the same permission
    ''' check, on any tab. Each matched key exits at once. Unmatched keys fall through and do
    ''' nothing.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                Select Case e.KeyCode
                    Case Keys.F12
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If
                        Exit Sub

                    Case Keys.S
                        If e.Alt Then
                            If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                If .Fields.Tabs.SelectedTab = "Grid" Then
                                    .Fields.GridSaveButton.Select()
                                    ' Passing Nothing for sender and args is enough, because
                                    ' GridSaveButton_Click reads neither and checks the button
                                    ' permission again itself.
                                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                                End If
                            End If
                        End If
                        Exit Sub

                    Case Keys.F11
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If
                        Exit Sub

                    Case Keys.C
                        If e.Alt Then
                            If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                If .Fields.Tabs.SelectedTab = "Grid" Then
                                    .Fields.GridCancelButton.Select()
                                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                End If
                            End If
                        End If
                        Exit Sub

                    Case Keys.F4
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' points the user to the expand button; otherwise it points to the
                        ' collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub

                    Case Keys.F
                        If e.Alt Then
                            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                _cfg.Fields.FilterPanelFilterButton.Select()
                                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        End If
                        Exit Sub

                    Case Keys.L
                        If e.Alt Then
                            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                _cfg.Fields.FilterPanelClearButton.Select()
                                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End If
                        Exit Sub
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the grid tab needs data. The grid is initialised lazily on first use. The reload
    ''' is skipped only when the screen is initialised, the grid has no unsaved edits and Grid_DATA
    ''' is valid. Any other combination reloads the grid through the DataBinder and re-enables it at
    ''' dependency level.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If (Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty)) OrElse (Not Grid_DATA.IsValid) Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
    End Sub


#Region " - Grid - "

    ''' <summary>
    ''' Central hook for inline edits. It writes the row's validity into the hidden COLUMN_ISVALID
    ''' column, which Grid_IsValid later scans. It then recomputes Save and Cancel visibility and
    ''' the modal state. A Nothing row skips the validity write, but the permissions are still
    ''' refreshed.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)
        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        Grid_RefreshControlPermissions(UserInteractionType.InlineGridEdit, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Handles grid button cells; only the delete button is acted on here.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"
                    ' A row that was not added in this session yet has no ClientReceiptID cannot
                    ' match a database record, so it is refused before anything changes.
                    If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientReceiptID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    ' Rows with no ID, as Nothing or DBNull, exist only in the grid and are
                    ' removed outright. Saved rows are only flagged: each click toggles
                    ' COLUMN_ISDELETED, so a second click undoes the delete. For example, a row
                    ' with ID 42 becomes flagged, then unflagged on the next click.
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientReceiptID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientReceiptID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()
                    ' Marking the grid dirty before calling Grid_GridChanged makes
                    ' Grid_RefreshControlPermissions see unsaved data and show Save and Cancel.
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Clicking the error-button cell of a row whose error flag is set shows that row's stored save
    ''' error. If the error text is empty, a fallback message is shown instead.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The grid counts as valid when it is hidden or has no data. Otherwise every row's
    ''' COLUMN_ISVALID must be True. A Nothing value converts to False, so an unset row counts as
    ''' invalid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .Grid.Data Is Nothing Then
                Return True
            Else
                Dim res = .Grid.Data.AsEnumerable.Where(Function(row) Not CBool(row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))).Any

                ' When every stored flag passes but the grid is dirty, the current row is checked
                ' live. That row may have been edited since Grid_GridChanged last wrote its flag.
                If Not res AndAlso .Grid.IsDirty Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not res
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns False only for a Nothing row. A row flagged deleted returns True at once, and every
    ''' other row also reaches the final True.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean
        With _cfg.Fields
            If row Is Nothing Then Return False

            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                Return True
            End If

            Return True
        End With
    End Function



#End Region


#Region "Filter"

    ''' <summary>
    ''' Checks the date range before querying. For example, From 10/05 and To 03/05 gives an error,
    ''' and the handler exits without touching the cache or the flag.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim errorList As New List(Of String)

            Dim dateFromAfterDateTo = .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value
            If dateFromAfterDateTo Then errorList.Add("'From Date' cannot be after 'To Date'")

            If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList))
                Exit Sub
            End If

            'set the cache items to null so it reloads with the filters
            Grid_DATA.CacheItem = Nothing

            'let the datalogic know that the user has clicked the query button
            _cfg.IsFilterButtonClicked = True

            ' Refresh reloads the screen. Because the cache item was cleared and the flag set, the
            ' data logic reads fresh data using the current filters.
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Restores the default filters and drops the cached grid data before reloading.
    ''' SpawnParameters is replaced, so values passed in when the screen was opened no longer apply.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New SpawnParameters

            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
            .LocationIDFilterComboBox.SelectedValue = Nothing
            ' The default From date is seven days before RENNONOR.SysDate. The null-conditional
            ' gives Nothing when SysDate is Nothing. The To date is left open.
            .DateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-7)
            .DateToFilterDatePicker.Value = Nothing
            .IsWWAgencyFilterCheckBox.IsChecked = False
            ' By default only non-QUAVIRA agencies are included.
            .IsNotWWAgencyFilterCheckBox.IsChecked = True
            ' Clearing the flag tells the data logic that this reload was not a user query.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the first control in the content panel, so the keyboard
    ''' user stays inside the visible part of the screen.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL).Controls.Item(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the client selector dialog without a preselected client. Any result other than Cancel
    ''' copies the chosen ClientID, and shows the client name in the selector text.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

            If result.Result <> DialogResult.Cancel Then
                .ClientID = CType(result.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, Screens.Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs on every filter edit. Filter permission first: the Filter button is shown only while
    ''' DataBinder.Filters_IsValid holds. Next the cached data is dropped, so RefreshState reports
    ''' no grid data and hides Export. After initialisation the content panel is hidden and the
    ''' query flag reset, so results loaded under old filters are not left on screen.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing

                ' The IsInitialised guard keeps the content panel from being hidden while the
                ' screen first sets its filter values.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the client selector handler: Filter button permission, cache
    ''' cleared, content hidden after initialisation, then state refreshed.
    ''' </summary>
    Public Sub PaymentMethodIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the client selector handler when the location filter changes.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the client selector handler when the From date changes; the range
    ''' against the To date is checked only when Filter is clicked.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the client selector handler when the To date changes.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' On leaving the From picker, a date outside the picker's MinValue to MaxValue range is
    ''' reported and cleared. The bound is shown as dd/MM/yyyy. Once the first check clears the
    ''' value, the second check skips, because Value is then Nothing.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso (CDate(.DateFromFilterDatePicker.Value) < .DateFromFilterDatePicker.MinValue) Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If

            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso (CDate(.DateFromFilterDatePicker.Value) > .DateFromFilterDatePicker.MaxValue) Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies the same range check and clearing to the To date picker.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso (CDate(.DateToFilterDatePicker.Value) < .DateToFilterDatePicker.MinValue) Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                .DateToFilterDatePicker.Value = Nothing
            End If

            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso (CDate(.DateToFilterDatePicker.Value) > .DateToFilterDatePicker.MaxValue) Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                .DateToFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

#End Region


#Region " ControlPermissions "

    ''' <summary>
    ''' Last unsaved-data state that was applied to the main form and filter controls, so the costly
    ''' global switch runs only when the state changes.
    ''' </summary>
    Private _stateIsDataUnsaved As Boolean

    ''' <summary>
    ''' Data counts as unsaved when either the DataBinder or the grid is dirty. On a change, for
    ''' example the first edit taking it from False to True, the main form becomes modal. At the
    ''' same time other windows, both menus and the filter inputs are disabled, and the filter,
    ''' clear, export and client-picker buttons are hidden. The reverse change restores them all.
    ''' The userInteractionType and gridName arguments are not read here.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim isDataUnsaved As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.Grid.IsDirty Then isDataUnsaved = True


            Dim isValid As Boolean = True

            If Not Grid_IsValid() Then isValid = False

            If Not _stateIsDataUnsaved = isDataUnsaved Then
                _stateIsDataUnsaved = isDataUnsaved
                App.MainForm.IsModal = isDataUnsaved

                Dim toGeneralPermission, toButtonPermission As PermissionType

                If isDataUnsaved Then
                    toGeneralPermission = CloudStreet.WinForms.Security.PermissionType.Disabled
                    toButtonPermission = CloudStreet.WinForms.Security.PermissionType.Hidden
                Else
                    toGeneralPermission = CloudStreet.WinForms.Security.PermissionType.Enabled
                    toButtonPermission = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If

                ' Left & Top menus
                App.MainForm.SetNonActiveWindows(toGeneralPermission)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = toGeneralPermission
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = toGeneralPermission


                .ClientIDFilterSelector.ControlPermissions.ModalPermissionType = toGeneralPermission
                .ClientIDFilterSelector_Button.ControlPermissions.ModalPermissionType = toButtonPermission
                .PaymentMethodIDFilterComboBox.ControlPermissions.ModalPermissionType = toGeneralPermission
                .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = toGeneralPermission
                .DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = toGeneralPermission
                .DateToFilterDatePicker.ControlPermissions.ModalPermissionType = toGeneralPermission
                .IsWWAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = toGeneralPermission
                .IsNotWWAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = toGeneralPermission
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = toButtonPermission
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = toButtonPermission
                .ExportReportButton.ControlPermissions.ModalPermissionType = toButtonPermission

            End If


            ' Save and Cancel are set on every call, not only on a change. Save needs unsaved and
            ' valid data. Cancel needs only unsaved data, so a user can still discard invalid
            ' edits.
            If (Not isDataUnsaved) OrElse (Not isValid) Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If

            If (Not isDataUnsaved) Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If

            .Grid.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Get State"

    ''' <summary>
    ''' Builds the screen state from the cache alone. It has no grid data when Grid_DATA holds no
    ''' cache item or its data is empty, which is true right after any filter change.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state-level permissions. Both controls are reset first and then re-applied,
    ''' so Export's Hidden state is set only while there is no cached data. The GridTab gets no
    ''' state rule here and is just reset and applied.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' Reset control permissions
                .GridTab.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()

                ' grid fields
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region


#Region " Change Tab Process "


#End Region


#Region " Save & Cancel "

    ''' <summary>
    ''' Saving runs only while the Save button is Enabled, so shortcut calls obey the same rule as
    ''' clicks. The DataBinder saves the grid, and the grid's error count sets the message text. For
    ''' example, 2 failed rows gives "2 record(s) could not be saved...", and no errors clears the
    ''' message.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        Dim isError As Boolean = True
        Dim saveIsSuccessful As Boolean = True
        Dim isPartialSuccess As Boolean = False

        With _cfg.Fields
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

            If isError Then
                ' save the data
                If saveIsSuccessful Then saveIsSuccessful = _cfg.DataBinder.Grid_Save()

                If .Grid.IsPartialSuccess Then isPartialSuccess = True
                If .Grid.HasError Then .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount) Else .Grid.SaveErrorMessage = Nothing
            End If

            ' A full save refreshes the whole screen. Otherwise only the grid is reloaded, so the
            ' failed rows can show their error icons, and the summary message is shown when the
            ' grid reports errors.
            If isError And saveIsSuccessful Then

                _cfg.Refresh()

            Else

                If isError Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Cancel discards edits by reloading the screen through Refresh, with no extra confirmation.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

#End Region

    ' tidy up the display when leaving the grid
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' When the whole grid is invalid and focus leaves on a new, unsaved row, that row is
        ' removed so an incomplete entry does not stay behind. Existing rows are never removed
        ' here.
        With _cfg.Fields
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

End Class

End Namespace
