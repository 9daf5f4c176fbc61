' Handles events for a contact-log list screen that filters entries by contact date range, search
' text, several user and status lists, and either a client or a supplier, and lets the user add or
' edit entries from there. Every handler goes through the shared Configuration held in _cfg, which
' supplies the Fields, DataBinder, Refresh and error helpers. Filter-control change handlers
' re-check filter validity, drop the cached grid data and hide the content panel. The grid then
' stays hidden until FilterButton_Click or ClearFilterButton_Click calls Refresh. Client and
' supplier filters exclude each other, and RefreshState enables each add button only while its
' matching filter holds an ID.
Imports Newtonsoft.Json
Imports ReportHelper
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.xEnums
Imports QUAVIRA.Main.Screens.ContactLog_Client.Editor
Imports QUAVIRA.Main.Screens.ContactLog_Supplier.Editor
Imports QUAVIRA.Main.Screens.Client.Details
Imports QUAVIRA.Main.Screens.Supplier.Details
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Business
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.ScreenGenerator
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ContactLog.List
''' <summary>
''' Built once per screen from its Configuration. Stateless apart from the last computed State, so
''' every decision reads the live control values through _cfg.Fields at the moment an event fires.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen configuration: the source of the filter controls, grid, data binder, refresh
    ''' and abort/close helpers that every handler below uses.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the State last computed by RefreshState. It stays Nothing until RefreshState first
    ''' runs, so CurrentState must not be read before then.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the last State snapshot to other screen code. It is not recomputed on read; it
    ''' changes only when RefreshState runs.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property


    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub


    ''' <summary>
    ''' Opens the client contact-log editor for the client currently chosen in the filter.
    ''' RefreshState disables this button while ClientID is Nothing, so the editor normally receives
    ''' a real client.
    ''' </summary>
    Public Sub ADDCONTACTLOG_CLIENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.ContactLog_Client.Editor.Configuration), New QUAVIRA.Main.Screens.ContactLog_Client.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})

            ' Reloads the list when the dialog was confirmed, and also when it was cancelled but
            ' reports a row-version validation, because the data may still have changed under it.
            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' Both branches can run on one close. A cancel with row-version validation first
            ' refreshes and then moves focus back to the first filter control.
            If result.Result = Windows.Forms.DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Supplier counterpart of the client add handler, passing the filtered SupplierID. Its button
    ''' is disabled by RefreshState while SupplierID is Nothing.
    ''' </summary>
    Public Sub ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New QUAVIRA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters With {.SupplierID = _cfg.Fields.SupplierID})

            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            If result.Result = Windows.Forms.DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Screen-level keyboard shortcuts. Errors raised inside are turned into an abort-and-close
    ''' request rather than escaping to the caller.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                ' F11 and Alt+C are caught here as explicit no-ops, so this handler takes no
                ' action for them.
                If e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    'Do nothing
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                    'Do nothing
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F4 Then
                    ' F4 toggles the filter panel. A zero-width expanded-filter column means the
                    ' panel is collapsed, so the expand button is highlighted. Any other width
                    ' highlights the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
                    ' Alt+F acts like pressing Filter, but only while that button's permission is
                    ' Enabled. Invalid filters leave it DisabledModal, so the shortcut then does
                    ' nothing. Passing Nothing as sender and args works because FilterButton_Click
                    ' reads neither.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
                    ' Alt+L clears the filters under the same permission rule, applied to the
                    ' Clear button.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException brings its own error type, message, parameter text and
            ' user-facing message into the abort request.
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is recorded as an Unknown error type, with the exception itself
            ' attached.
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            ' This runs whether or not an exception occurred. A screen already flagged for abort
            ' by earlier code is therefore also reported here as a critical error.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Prepares the grid tab when it is shown. The grid is initialised on first use and then
    ''' reloaded only when needed.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg

            'Initialise all Grids that have not yet been loaded
            If Not .Fields.Grid.IsInitialised Then
                ' Initialisation happens once. Later calls find IsInitialised True and go straight
                ' to the reload check.
                .Fields.Grid.Initialise()
            End If

            'Refresh any grids if thier definition has been changed and/or their data is not valid for current filter state
            'Note: the grid data count display and scroll bar are updated by the VirtualGrid on the DatasourceAssigned event
            If Not (.IsInitialised AndAlso Not .Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                ' Reached when the screen is not yet initialised, or the grid is dirty, or
                ' Grid_DATA is not valid. For example, an initialised screen with a clean grid and
                ' valid data skips the reload, and its Grid stays enabled by its existing
                ' permission.
                .DataBinder.Refresh_Grid()

                'Attach Permissions
                .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End With
    End Sub


    ''' <summary>
    ''' Dispatches grid row buttons by name. Editors open as dialogs and refresh the list when the
    ''' dialog was not cancelled or reports row-version validation. Client and supplier detail
    ''' screens open through OpenScreen and trigger no refresh here.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            Select Case buttonName

                Case "GRID_EDITCONTACTLOG_CLIENTBUTTON"
                    ' A row without a ContactLogID has no entry to act on, so each branch returns
                    ' without opening anything.
                    If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then
                        Exit Sub
                    End If
                    ' Opens the existing entry by ContactLogID, not by client. The editor
                    ' therefore loads the entry as saved rather than starting a new one.
                    Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.ContactLog_Client.Editor.Configuration),
                                                         New QUAVIRA.Main.Screens.ContactLog_Client.Editor.SpawnParameters() With {
                                                            .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                                                         })
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                Case "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then
                        Exit Sub
                    End If
                    Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.ContactLog_Supplier.Editor.Configuration),
                                                         New QUAVIRA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters() With {
                                                            .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                                                         })
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                Case "GRID_EDITCLIENTBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then
                        Exit Sub
                    End If
                    ' The ContactLogID check above gates this branch, while the screen is opened
                    ' with the row's ClientID value.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Client.Details.Configuration),
                                            New QUAVIRA.Main.Screens.Client.Details.SpawnParameters() With {
                                            .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                                            }, False)

                Case "GRID_EDITSUPPLIERBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then
                        Exit Sub
                    End If
                    ' The ContactLogID check above gates this branch, while the screen is opened
                    ' with the row's SupplierID value.
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Supplier.Details.Configuration),
                                            New QUAVIRA.Main.Screens.Supplier.Details.SpawnParameters() With {
                                            .SupplierID = row.Value(Fields.Grid_Columns.SupplierID)
                                            }, False)

            End Select
        End With
    End Sub


    ''' <summary>
    ''' A double-click runs the default action, the first dropdown menu item, only when that item is
    ''' Enabled, or is Disabled_DataUpdateDependencyModal but is neither a data action nor modal.
    ''' The row must also be flagged IsClient, so supplier rows do nothing on double-click.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields

            'Execute the default dropdown menu action if required
            If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                                        Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Disabled_DataUpdateDependencyModal AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) AndAlso
               row.Value(Fields.Grid_Columns.IsClient) Then

                ' Reuses the grid-button path, so the same empty-ContactLogID guard and refresh
                ' rules apply.
                Grid_ButtonClick(sender, "GRID_EDITCONTACTLOG_CLIENTBUTTON", row)
            End If

        End With
    End Sub


    ''' <summary>
    ''' Validates the date range, then forces a fresh load. Only a successful pass sets
    ''' IsFilterButtonClicked, which every filter change handler resets to False.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim errorList As New List(Of String)

            ' The pickers hold nullable dates. If either is empty the comparison yields Nothing,
            ' which If treats as False, so a range with one open end passes. For example, From set
            ' and To empty raises no error.
            If .AddedDateFromFilterDatePicker.Value > .AddedDateToFilterDatePicker.Value Then errorList.Add("'Contact Date From' cannot be after 'Contact Date To'")

            If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
            Else

                ' Dropping the cached item before Refresh means the reload uses the current
                ' control values instead of data cached for older filters.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End If
        End With
    End Sub


    ''' <summary>
    ''' Restores the default filters and reloads. The date range goes back to one month before
    ''' RENNONOR.SysDate up to SysDate, and every other filter is emptied.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            'Clear the caches and reset the filters
            Grid_DATA.CacheItem = Nothing
            ' A fresh SpawnParameters discards any filter values the screen was opened with, so
            ' they do not come back on the next load.
            _cfg.SpawnParameters = New SpawnParameters

            'Set initial value for Added Date From filter
            '-------------------------------------------------------------------------------------------------------------
            .AddedDateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddMonths(-1)
            '-------------------------------------------------------------------------------------------------------------

            'Set initial value for Added Date To filter
            .AddedDateToFilterDatePicker.Value = RENNONOR.SysDate
            ' The From default set above comes from AddMonths(-1) on RENNONOR.SysDate, which keeps
            ' the day but clamps it to the target month's length. A day-31 SysDate following a
            ' 30-day month gives day 30. A Nothing SysDate leaves both dates empty through the
            ' null-conditional.
            .DBSearchTextFilterTextBox.Value = Nothing
            .AddedByUIDFilterComboBox.SelectedValue = Nothing
            .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            ' Each ID is cleared before its selector text. If the selector's TextChanged handler
            ' runs, it then finds the ID Nothing and does not clear the other party's filter.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .SupplierID = Nothing
            .SupplierIDFilterSelector.Value = Nothing
            .ContactLogStatusIDFilterComboBox.SelectedValue = Nothing
            .ActionByUIDFilterComboBox.SelectedValue = Nothing
            ' Set after all controls are reset, so the final state is "not filtered", whatever the
            ' change handlers did along the way.
            _cfg.IsFilterButtonClicked = False

            'Refresh to clear grid
            _cfg.Refresh()

        End With
    End Sub


    ''' <summary>
    ''' The cast assumes the content panel is a TableLayoutPanel with at least one child control.
    ''' Focus starts from its first child and moves to the next selectable control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Collapse the filter panel
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        'Select the first content control
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub


    ''' <summary>
    ''' Focus goes to the first filter after expanding, matching what the add handlers do after a
    ''' cancelled dialog.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Expand the filter panel
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        'Select the text filter as it is lightweight and will not interfere with the data load events
        _cfg.SelectFirstFilter()
    End Sub


    ''' <summary>
    ''' Lets the user pick a client in a selector dialog that opens with no preselection. On cancel
    ''' the current filter is left unchanged.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration), New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters() With {
                                                                                                                                       .ClientID = Nothing
                                                                                                                                      })

            If result.Result <> DialogResult.Cancel Then
                ' The ID is stored before the displayed name. ClientIDFilterSelector_TextChanged
                ' reads ClientID to decide whether to clear the supplier filter, so it must
                ' already hold the new value when the text changes.
                .ClientID = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientName
            End If
        End With
    End Sub


    Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Supplier.Selector.Configuration), New QUAVIRA.Main.Screens.Supplier.Selector.SpawnParameters() With {
                                                                                                                                       .SupplierID = Nothing
                                                                                                                                      })

            If result.Result <> DialogResult.Cancel Then
                ' The ID is set before the name for the same reason as on the client side:
                ' SupplierIDFilterSelector_TextChanged checks SupplierID.
                .SupplierID = CType(result.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierID
                .SupplierIDFilterSelector.Value = CType(result.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierName
            End If
        End With
    End Sub


    ''' <summary>
    ''' This is the shared pattern of every filter change handler: re-check validity, drop the
    ''' cache, then mark the results as stale.
    ''' </summary>
    Public Sub AddedDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Filters_IsValid decides whether the Filter button, and with it the Alt+F
                    ' shortcut, can be used. Only the modal permission layer is set, so other
                    ' permission layers on the button stay as they were.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    ' Skipped before the screen is initialised, so values assigned during setup do
                    ' not hide the content panel or reset the flag. Afterwards, any change hides
                    ' the grid until the user filters again.
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps as the From date handler, triggered by the To date.
    ''' </summary>
    Public Sub AddedDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps, triggered by edits to the search text. Each keystroke therefore drops the cache
    ''' and hides the results.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps, triggered by the added-by user list.
    ''' </summary>
    Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps, triggered by the account manager list.
    ''' </summary>
    Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Besides the usual change steps, this handler keeps client and supplier filtering mutually
    ''' exclusive and refreshes the add-button state.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear all FK Search fields which have data
                If .ClientID IsNot Nothing Then
                    ' Runs only when a client ID is present, such as right after a client is
                    ' picked. Clearing a selector leaves ClientID as set by its caller and so does
                    ' not wipe the supplier.
                    .SupplierID = Nothing
                    .SupplierIDFilterSelector.Value = Nothing
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Called last so the add buttons reflect the ID values left after the clearing
                ' above. For example, picking a client enables the client add button and disables
                ' the supplier one.
                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of the client selector handler: a set SupplierID clears the client filter, then the
    ''' add buttons are refreshed.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear all FK Search fields which have data
                If .SupplierID IsNot Nothing Then
                    ' Runs only with a supplier ID present, so picking a supplier clears any
                    ' chosen client.
                    .ClientID = Nothing
                    .ClientIDFilterSelector.Value = Nothing
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Re-evaluated after the clearing above, so the client add button ends up disabled
                ' and the supplier add button enabled.
                RefreshState()

            End With

        Catch ex As ScreenDataException
            ' Same abort path as the other handlers.
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps, triggered by the contact-log status list.
    ''' </summary>
    Public Sub ContactLogStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same steps, triggered by the action-by user list.
    ''' </summary>
    Public Sub ActionByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields

                'Set the filter button permission state
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                End If

                'Clear the cache to ensure data is re-loaded with current control values
                Grid_DATA.CacheItem = Nothing

                'Mark the filters as changed and hide VirtualGrid
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' When focus leaves, a From date outside the picker's MinValue..MaxValue range is reported and
    ''' cleared.
    ''' </summary>
    Public Sub AddedDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' An empty value skips both checks. If the first check clears the value, the IsNot
            ' Nothing guard makes the second check skip too, so at most one message is shown.
            If .AddedDateFromFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue Then
                'Input needs adjustment - inform the user of the reason
                MessageBoxHelper.ShowOK($"'Contact Date From' cannot be before {.AddedDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                'Clear the user input
                .AddedDateFromFilterDatePicker.Value = Nothing
            End If
            ' Upper bound check. Bounds are shown in dd/MM/yyyy form in the message.
            If .AddedDateFromFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue Then
                'Input needs adjustment - inform the user of the reason
                MessageBoxHelper.ShowOK($"'Contact Date From' cannot be after {.AddedDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                'Clear the user input
                .AddedDateFromFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Same range enforcement, for the To date picker.
    ''' </summary>
    Public Sub AddedDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            If .AddedDateToFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateToFilterDatePicker.Value < .AddedDateToFilterDatePicker.MinValue Then
                'Input needs adjustment - inform the user of the reason
                MessageBoxHelper.ShowOK($"'Contact Date To' cannot be before {.AddedDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                'Clear the user input
                .AddedDateToFilterDatePicker.Value = Nothing
            End If
            ' Upper bound for To. A cleared value later counts as an open end in
            ' FilterButton_Click's range check.
            If .AddedDateToFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateToFilterDatePicker.Value > .AddedDateToFilterDatePicker.MaxValue Then
                'Input needs adjustment - inform the user of the reason
                MessageBoxHelper.ShowOK($"'Contact Date To' cannot be after {.AddedDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                'Clear the user input
                .AddedDateToFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub


    '--------------------------------------------------------------------------------------------------------------------
    Protected Function GetState() As State
        ' Two flags, passed in client-then-supplier order, that record whether each ID filter is
        ' empty. RefreshState reads them back as HasNoClientIDFilter and HasNoSupplierIDFilter.
        Dim f As Fields = _cfg.Fields
        Return New State(f.ClientID Is Nothing, f.SupplierID Is Nothing)
    End Function

    ''' <summary>
    ''' Recomputes the State and reapplies button and grid-tab permissions from it. Each control is
    ''' reset first, then its state permission is set if needed, then the result is applied.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' The snapshot is taken first, so the checks below and any later CurrentState
                ' reader see the same values.
                _currentState = GetState()

                'Grids
                .GridTab.ControlPermissions.ResetState()

                'Buttons
                .AddContactLog_ClientButton.ControlPermissions.ResetState()
                ' Resetting before setting means a button disabled by an earlier state is
                ' re-enabled once its filter gets a value. Without the reset it would stay
                ' disabled.
                .AddContactLog_SupplierButton.ControlPermissions.ResetState()

                ' With no client filter, the client add button is disabled, because its editor
                ' would receive no ClientID.
                If CurrentState.HasNoClientIDFilter Then
                    .AddContactLog_ClientButton.ControlPermissions.StatePermissionType = PermissionType.DisabledModal
                End If
                If CurrentState.HasNoSupplierIDFilter Then
                    .AddContactLog_SupplierButton.ControlPermissions.StatePermissionType = PermissionType.DisabledModal
                End If

                ' The state permissions only take effect on the controls once they are applied
                ' here.
                .AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
                .AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()

                ' The grid tab is reset and reapplied without any state-specific change. This
                ' re-evaluates its permissions from their other sources.
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorType.Unknown, Integer), Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


End Class

End Namespace
