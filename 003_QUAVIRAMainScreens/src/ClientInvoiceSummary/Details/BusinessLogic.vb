' Handles the user-facing logic of the client invoice summary details screen: keyboard shortcuts,
' grid button clicks and double-clicks, the filter panel's buttons and field events, and the
' permission state of its tabs. Every handler reads and writes through the Configuration given to
' the constructor, which supplies the fields, the data binder, Refresh and the abort-and-close
' mechanism. Editing any filter drops the cached grid data (Grid_DATA.CacheItem) and, once the
' screen is initialised, hides the content until Filter is clicked again. Filter validates the
' date range and then refreshes; Clear restores the default filters and refreshes. Several
' handlers turn exceptions into an abort-and-close request, which the main form then reports as a
' critical screen error.
Option Explicit On
Option Infer On

Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Structures
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.ClientInvoiceSummary_Process.Editor
Imports QUAVIRA.Main.Screens.SalesOrder.Details

Imports Telerik.WinControls

Namespace ClientInvoiceSummary.Details

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration and the last computed State; every other
    ''' value is read from or written to the configuration's fields.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor and used by every handler below for fields, data binding,
        ''' refreshing and error reporting.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Holds the State built by the last RefreshState that got past its in-progress check; it
        ''' keeps its previous value whenever that check makes RefreshState exit early.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Gives code elsewhere in the assembly read-only access to the state computed by
        ''' RefreshState; it is not recomputed when read.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; nothing is read from it here, so the configuration need
        ''' not be fully set up yet.
        ''' </summary>
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

#Region "Tab Changed"

        ''' <summary>
        ''' Any tab change triggers a full configuration Refresh; sender and e are ignored.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)

            _cfg.Refresh()

        End Sub

#End Region

#Region "Keyboard Shortcuts"

        ''' <summary>
        ''' Checks the keys in a fixed order and returns at the first match, so at most one shortcut
        ''' acts per key press; F11 and Alt+C return at once and do nothing here.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    If (e.KeyCode = Keys.F11) Then
                        Exit Sub
                    End If

                    ' In VB the = comparison binds tighter than And, so this reads as e.Alt And
                    ' (e.KeyCode = Keys.C), a Boolean And of two conditions.
                    If (e.Alt And e.KeyCode = Keys.C) Then
                        Exit Sub
                    End If

                    If (e.KeyCode = Keys.F4) Then

                        ' A zero-width expanded-filter column means the panel is collapsed, so the
                        ' expand button is highlighted; any other width highlights the collapse
                        ' button. F4 only highlights and never toggles the panel itself.
                        If (CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        ' do not process the other shortcuts
                        Exit Sub

                    End If

                    ' Filter shortcut
                    If (e.Alt And e.KeyCode = Keys.F) Then

                        ' The shortcut runs only when the Filter button's current permission is
                        ' Enabled; otherwise the key is still consumed, because the Exit Sub below
                        ' runs either way.
                        If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then

                            .Fields.FilterPanelFilterButton.Select()
                            ' Selecting the button first moves focus to it as a mouse click would,
                            ' then the handler is called through the configuration's BusinessLogic
                            ' with Nothing for both arguments, which FilterButton_Click does not
                            ' use.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                        End If

                        Exit Sub

                    End If

                    ' Clear filter shortcut
                    If (e.Alt And e.KeyCode = Keys.L) Then

                        If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then

                            .Fields.FilterPanelClearButton.Select()
                            ' Same pattern as the Filter shortcut: permission check, focus, then
                            ' the click handler, which ignores its Nothing arguments.
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                        End If

                        Exit Sub

                    End If

                End With

            Catch ex As ScreenDataException

                ' A ScreenDataException supplies its own error type, message, parameter text and
                ' user message; the exception object itself is not passed on.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                ' Any other exception passes the fixed code 19 together with the exception object
                ' and no text.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                ' The Finally block runs after success as well as failure, so an abort flag that
                ' was already set on the configuration also leads to ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "Grid"

#Region "Refresh"

        ''' <summary>
        ''' Initialises the grid control on first use, then reloads its data through the data binder
        ''' unless the loaded data can be kept.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            ' refresh grid data if not already refreshed
            If (Not _cfg.Fields.Grid.IsInitialised) Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' Reloads when any of these holds: the screen is not initialised, the grid is dirty,
            ' or Grid_DATA is not valid. For example, on first load IsInitialised is False, so it
            ' reloads even with a valid cache; later, a clean grid with valid data skips the
            ' reload.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then

                _cfg.DataBinder.Refresh_Grid()

                ' The grid's dependency permission is set to Enabled only after a reload; when the
                ' reload is skipped it is left as it was.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

#End Region

#Region "Button click"

        ''' <summary>
        ''' Dispatches on the button name; names not listed do nothing. Each branch exits early when
        ''' the row's ID cell is Nothing, so a button on a row without an ID has no effect.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' Opens another instance of this same screen type on its report tab, passing
                    ' the clicked row's summary ID and a copy of every current filter value, so
                    ' the new screen starts with the same filters as this one.
                    Case "GRID_VIEWCLIENTINVOICESUMMARYREPORTBUTTON"

                        If (row(Fields.Grid_Columns.ClientInvoiceSummaryID) Is Nothing) Then
                            Exit Sub
                        End If

                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With
                                                        {
                                                            .ClientID = _cfg.Fields.ClientID,
                                                            .ClientInvoiceSummaryReport_ClientInvoiceSummaryID = DirectCast(row(Fields.Grid_Columns.ClientInvoiceSummaryID), Integer?),
                                                            .HasInvoiceSummary = _cfg.Fields.HasInvoiceSummaryFilter,
                                                            .IsClientInvoiceSummaryReportTab = True,
                                                            .IsNotSent = _cfg.Fields.IsNotSentFilterCheckBox.IsChecked,
                                                            .IsNotWWAgency = _cfg.Fields.IsNotWWAgencyFilterCheckBox.IsChecked,
                                                            .IsWWAgency = _cfg.Fields.IsWWAgencyFilterCheckBox.IsChecked,
                                                            .SaleByUID = _cfg.Fields.SaleByUIDFilterComboBox.SelectedValue,
                                                            .SalesOrderNo = DirectCast(_cfg.Fields.SalesOrderNoFilterTextBox.Value, Integer?),
                                                            .StatementDateFrom = _cfg.Fields.StatementDateFromFilterDatePicker.Value,
                                                            .StatementDateTo = _cfg.Fields.StatementDateToFilterDatePicker.Value
                                                        }, False)

                    ' Opens the process editor as a modal dialog given only the summary ID; the
                    ' returned ScreenResult decides whether this screen reloads.
                    Case "GRID_EDITCLIENTINVOICESUMMARY_PROCESSBUTTON"

                        If (row(Fields.Grid_Columns.ClientInvoiceSummaryID) Is Nothing) Then
                            Exit Sub
                        End If

                        Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.ClientInvoiceSummary_Process.Editor.Configuration), New QUAVIRA.Main.Screens.ClientInvoiceSummary_Process.Editor.SpawnParameters() With
                         {
                            .ClientInvoiceSummaryID = DirectCast(row(Fields.Grid_Columns.ClientInvoiceSummaryID), Integer?)
                         })

                        ' Reloads unless the dialog was a plain cancel: a result other than Cancel
                        ' reloads; Cancel with HasRowVersionValidation True still reloads; Cancel
                        ' with it False leaves the grid as it is.
                        If (screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation) Then
                            _cfg.Refresh()
                        End If

                    ' Reads SalesOrderID from the child column set, so this branch works on child
                    ' rows, as passed by Grid_ChildRowDoubleClick.
                    Case "GRID_EDITSALESORDERBUTTON"

                        If (row(Fields.Grid_Columns.Child.SalesOrderID) Is Nothing) Then
                            Exit Sub
                        End If

                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With
                                    {
                                        .SalesOrderID = DirectCast(row(Fields.Grid_Columns.Child.SalesOrderID), Integer?)
                                    }, False)

                End Select

            End With

        End Sub

#End Region

#Region "Hotkeys"

        ''' <summary>
        ''' Double-clicking a parent row acts as the edit-process button only when that button may
        ''' run. Enabled always runs it; ReadOnly runs it only if the button is neither a data
        ''' action nor modal; any other permission does nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                If _
                        (Fields.Grid_Columns.EditClientInvoiceSummary_ProcessButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) _
                    OrElse _
                        (Fields.Grid_Columns.EditClientInvoiceSummary_ProcessButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso _
                         Not Fields.Grid_Columns.EditClientInvoiceSummary_ProcessButton.IsDataAction AndAlso _
                         Not Fields.Grid_Columns.EditClientInvoiceSummary_ProcessButton.ControlPermissions.IsModal) _
                    Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTINVOICESUMMARY_PROCESSBUTTON", row)
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same rule as Grid_RowDoubleClick, applied to the child rows' edit-sales-order button.
        ''' </summary>
        Friend Sub Grid_ChildRowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                If _
                        (Fields.Grid_Columns.Child.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) _
                    OrElse _
                        (Fields.Grid_Columns.Child.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso _
                         Not Fields.Grid_Columns.Child.EditSalesOrderButton.IsDataAction AndAlso _
                         Not Fields.Grid_Columns.Child.EditSalesOrderButton.ControlPermissions.IsModal) _
                    Then
                    Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
                End If

            End With

        End Sub

#End Region

#End Region

#Region "Filters"

#Region "Buttons"

#Region "Filter"

        ''' <summary>
        ''' Validates the filters before refreshing. On failure only a message box is shown; the
        ''' cache and IsFilterButtonClicked are left untouched.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' validate fields
                Dim validationMessages = New List(Of String)

                Dim date1 = .StatementDateFromFilterDatePicker.Value
                Dim date2 = .StatementDateToFilterDatePicker.Value
                ' The order check applies only when both dates are set. For example, From set and
                ' To empty passes. AndAlso short-circuits, so .Value is never read on an empty
                ' date, and the Boolean? always holds a value, which GetValueOrDefault returns.
                If (New Boolean?(date1.HasValue AndAlso date2.HasValue AndAlso date1.Value > date2.Value)).GetValueOrDefault() Then
                    validationMessages.Add("'Statement Date From' cannot be after 'Statement Date To'")
                End If

                ' All messages are joined with CRLF, one per line, into a single OK box.
                If validationMessages.Count > 0 Then

                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)

                Else

                    ' Dropping the cache forces the Refresh to reload with the new filters.
                    ' IsFilterButtonClicked becomes True here, while Clear and every filter edit
                    ' set it back to False.
                    Grid_DATA.CacheItem = Nothing
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()

                End If

            End With

        End Sub

#End Region

#Region "Clear Filters"

        ''' <summary>
        ''' Resets every filter control, the hidden report-ID filter and the spawn parameters, then
        ''' refreshes.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters replaces the one the screen was opened with, so later
                ' reads of _cfg.SpawnParameters no longer see the original values, such as those
                ' from the view-report button.
                _cfg.SpawnParameters = New SpawnParameters()

                ' Client
                .ClientID = Nothing
                ' The selected client is kept in two places: the ID in ClientID and the displayed
                ' name in the selector's Value, both set by ClientIDFilterSelector_Button_Click.
                ' Both must be cleared.
                .ClientIDFilterSelector.Value = Nothing

                ' Sales By (Account Manager)
                .SaleByUIDFilterComboBox.SelectedValue = Nothing

                ' Sales Order No
                .SalesOrderNoFilterTextBox.Value = Nothing

                ' Statement Date
                .StatementDateFromFilterDatePicker.Value = Nothing
                .StatementDateToFilterDatePicker.Value = Nothing

                ' isWWAgency
                .IsWWAgencyFilterCheckBox.IsChecked = False
                ' Clear restores defaults rather than blanks: not-QUAVIRA-agency, not-sent and
                ' has-summary are all left True, QUAVIRA-agency False.
                .IsNotWWAgencyFilterCheckBox.IsChecked = True

                ' IsNotSent
                .IsNotSentFilterCheckBox.IsChecked = True

                .HasInvoiceSummaryFilter = True

                ' clear hidden fields
                .ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter = Nothing

                ' refresh grid
                _cfg.IsFilterButtonClicked = False
                ' Unlike Filter, this refreshes with IsFilterButtonClicked False and skips the
                ' date-order check; both dates are empty at this point anyway.
                _cfg.Refresh()

            End With

        End Sub

#End Region

#Region "Collapse"

        ''' <summary>
        ''' Collapses the filter panel, then moves focus using the first control of the content
        ''' panel. The panel must be a TableLayoutPanel with at least one control, or the DirectCast
        ''' or Controls(0) throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

        End Sub

#End Region

#Region "Expand"

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter field.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

#End Region

#End Region

#Region "ClientID"

        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            ' Opens the client selector with no client preselected. On Cancel both the ID and the
            ' displayed name keep their old values.
            Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
            With _cfg.Fields

                result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

                If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
                    ' result.Fields must be the client selector's Fields type for these casts to
                    ' succeed; the ID and name are copied together so the two stay in step.
                    .ClientID = DirectCast(result.Fields, Screens.Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = DirectCast(result.Fields, Screens.Client.Selector.Fields).ClientName
                End If

            End With

        End Sub

        ''' <summary>
        ''' On every client text change, the Filter button's modal permission follows
        ''' DataBinder.Filters_IsValid and the cached grid data is dropped. Once the screen is
        ''' initialised, IsFilterButtonClicked is reset and the content panel hidden, so no results
        ''' are shown until Filter is clicked again.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation only the button permission and the cache change; the
                    ' flag and the panel visibility are left alone.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "SaleBy"

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the sales-by selection
        ''' changes.
        ''' </summary>
        Public Sub SaleByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "Sales Order No"

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run on each text change of the sales
        ''' order number.
        ''' </summary>
        Public Sub SalesOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "Statement Date (from/to)"

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the from date changes. The
        ''' order between the two dates is checked only in FilterButton_Click.
        ''' </summary>
        Public Sub StatementDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the to date changes.
        ''' </summary>
        Public Sub StatementDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "Not Sent"

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the not-sent check box
        ''' toggles.
        ''' </summary>
        Public Sub IsNotSentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the agency check box toggles.
        ''' </summary>
        Public Sub IsWWAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as ClientIDFilterSelector_TextChanged, run when the not-agency check box
        ''' toggles.
        ''' </summary>
        Public Sub IsNotWWAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If (_cfg.DataBinder.Filters_IsValid) Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region "Leave"

        ''' <summary>
        ''' When focus leaves, an out-of-range number is reported and cleared to Nothing. After the
        ''' first check clears the value, the second sees Nothing, so at most one message appears.
        ''' </summary>
        Public Sub SalesOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' handle Min/Max value for Sales Order No
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                    ' The ################# custom format prints the bound as a whole number with
                    ' no group separators; for example, a bound of 99999999 prints as 99999999.
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Invoice No' cannot be less than {0:#################}", .SalesOrderNoFilterTextBox.MinValue), False)
                    .SalesOrderNoFilterTextBox.Value = Nothing
                End If
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Invoice No' cannot be greater than {0:#################}", .SalesOrderNoFilterTextBox.MaxValue), False)
                    .SalesOrderNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Checks the from date against the picker's own Min/Max on leaving, reporting and clearing
        ''' an out-of-range value. This is separate from the from-to order check in
        ''' FilterButton_Click.
        ''' </summary>
        Public Sub StatementDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' handle Min/Max value
                If .StatementDateFromFilterDatePicker.Value.HasValue AndAlso .StatementDateFromFilterDatePicker.Value.Value < .StatementDateFromFilterDatePicker.MinValue Then
                    ' The dd/MM/yyyy format prints a two-digit day and month and a four-digit
                    ' year, separated by slashes.
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Statement Date From' cannot be before {0:dd/MM/yyyy}", .StatementDateFromFilterDatePicker.MinValue), False)
                    .StatementDateFromFilterDatePicker.Value = Nothing
                End If
                If .StatementDateFromFilterDatePicker.Value.HasValue AndAlso .StatementDateFromFilterDatePicker.Value.Value > .StatementDateFromFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Statement Date From' cannot be after {0:dd/MM/yyyy}", .StatementDateFromFilterDatePicker.MaxValue), False)
                    .StatementDateFromFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same range check as the from-date Leave handler, against the to-date picker's own
        ''' bounds.
        ''' </summary>
        Public Sub StatementDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' handle Min/Max value
                If .StatementDateToFilterDatePicker.Value.HasValue AndAlso .StatementDateToFilterDatePicker.Value.Value < .StatementDateToFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Statement Date To' cannot be before {0:dd/MM/yyyy}", .StatementDateToFilterDatePicker.MinValue), False)
                    .StatementDateToFilterDatePicker.Value = Nothing
                End If
                If .StatementDateToFilterDatePicker.Value.HasValue AndAlso .StatementDateToFilterDatePicker.Value.Value > .StatementDateToFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Statement Date To' cannot be after {0:dd/MM/yyyy}", .StatementDateToFilterDatePicker.MaxValue), False)
                    .StatementDateToFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

#End Region

#End Region

#Region "State"

        ''' <summary>
        ''' Builds a State from a single Boolean: True when the selected tab's name is anything
        ''' other than "ClientInvoiceSummaryReport". For example, the main tab gives True and the
        ''' report tab gives False.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(.Tabs.SelectedTab <> "ClientInvoiceSummaryReport")

            End With

        End Function

        ''' <summary>
        ''' Recomputes the screen state and reapplies the tab permissions: reset, adjust for the
        ''' state, then apply.
        ''' </summary>
        Public Sub RefreshState()

            Try

                ' While a tab filter refresh is in progress, nothing happens: _currentState and
                ' all permissions keep their previous values.
                If _cfg.IsScreenTabFilterRefreshInProgress Then
                    Exit Sub
                End If

                With _cfg.Fields

                    ' The state is computed before any permission is touched, so the adjustments
                    ' below use the current tab selection.
                    _currentState = GetState()

                    ' Reset permissions.
                    .MainTab.ControlPermissions.ResetState()
                    .ClientInvoiceSummaryReportTab.ControlPermissions.ResetState()

                    ' Activate selected tab permissions for the current state of the screen.
                    If .Tabs.SelectedTab = .ClientInvoiceSummaryReportTab.Name Then
                        .ClientInvoiceSummaryReportTab.ControlPermissions.ResetState()
                    End If

                    ' Activate screen permission.
                    If _currentState.IsNotReportActive Then
                        ' When the report is not active, the report tab's state permission becomes
                        ' Disabled, and if that tab is still selected, the default tab is selected
                        ' instead.
                        .ClientInvoiceSummaryReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                        If .Tabs.SelectedTab = .ClientInvoiceSummaryReportTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If

                    ' Apply permissions.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    ' Applying comes after the state permission is set, so a Disabled value set
                    ' above takes effect in this same pass.
                    .ClientInvoiceSummaryReportTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .ClientInvoiceSummaryReportTab.Name Then
                        .ClientInvoiceSummaryReportTab.ControlPermissions.ApplyPermissionType()
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
                End If

            End Try

        End Sub

#End Region

    End Class

End Namespace
