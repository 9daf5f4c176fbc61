' Drives an event-log list screen: its keyboard shortcuts, the filter panel, grid row buttons and
' the row actions behind them. Every method works through the shared Configuration in _cfg, which
' supplies the fields, the data binder, the abort flag and Refresh. Each filter-change handler
' follows one sequence: recheck the filters to enable or disable the Filter button, drop the
' cached grid data, and, once the screen is initialised, clear IsFilterButtonClicked and hide the
' content panel. Results therefore stay hidden until Filter is pressed again. Grid actions either
' open the editor dialog or run a data-layer procedure, then refresh the screen.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers.MessageBoxHelper
Imports CloudStreet.WinForms.Settings.WFSV

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Client
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.ScreenShared
Imports QUAVIRA.Main.Screens.EventLog.Editor


Namespace EventLog.List

Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration passed in by the constructor. It is read-only, so every handler in this
    ''' class works on the same screen state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Handles the screen's keyboard shortcuts. Alt+F and Alt+L call the Filter and Clear handlers
    ''' directly with Nothing arguments, which works because those handlers never read sender or e.
    ''' Any other key falls through with no action.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                ' F11 and Alt+C return before the remaining checks, so nothing else in this method
                ' reacts to them. e.Alt And (e.KeyCode = C) is a Boolean And, because the
                ' comparison binds first.
                If e.KeyCode = Keys.F11 Then Exit Sub
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                If e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded-filter column means the panel is collapsed, so F4
                    ' highlights the Expand button. Otherwise it highlights the Collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.F Then
                    ' The shortcut only acts when the button itself is Read_Write. The key press
                    ' is still consumed by Exit Sub when the button is not Read_Write.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Read_Write Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Read_Write Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException forwards its own error type, parameter text and user message.
            ' Any other exception is wrapped as ErrorTypes.Exception.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            ' Runs whether or not an exception occurred, so an abort flag that is already set also
            ' triggers critical-error handling here.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid on first use. It reloads the grid only when the screen is not yet
    ''' initialised, the grid is dirty or the cached grid data is no longer valid. A reload also
    ''' sets the grid's dependency permission to Read_Write.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()

        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Read_Write
        End If

    End Sub

    ''' <summary>
    ''' Dispatches a grid button by its name string. A name matching none of the cases does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITEVENTLOGBUTTON"
                    ' A row with no EventLogID is skipped, so the editor only ever opens for an
                    ' existing log entry.
                    If row.Value(Fields.Grid_Columns.EventLogID) Is Nothing Then Exit Sub
                    Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.EventLogID = row.Value(Fields.Grid_Columns.EventLogID)})
                    ' Refreshes after any non-Cancel result. A Cancel still refreshes when
                    ' HasRowVersionValidation is set, so the list is reloaded when the editor
                    ' reported a row-version check.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                Case "GRID_AUTOCOMPLETEBUTTON"
                    _cfg.BusinessLogic.AutoComplete(row)
                Case "GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON"
                    _cfg.BusinessLogic.DBScheduleJob_ClearBlockedUntilDateTime(row)
                Case "GRID_DBSCHEDULEJOB_RESETBUTTON"
                    _cfg.BusinessLogic.DBScheduleJob_Reset(row)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the condition reads Read_Write OrElse (Read_Only
    ''' AndAlso not a data action AndAlso not modal). Read_Write opens the editor. Read_Only opens
    ''' it only for a non-data-action, non-modal button. Any other permission does nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

        With _cfg.Fields

            If .Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Read_Write OrElse
               .Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Read_Only AndAlso
               Not .Grid_Columns.EditEventLogButton.IsDataAction AndAlso
               Not .Grid_Columns.EditEventLogButton.ControlPermissions.IsModal Then Grid_ButtonClick(sender, "GRID_EDITEVENTLOGBUTTON", row)

        End With

    End Sub

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' Clearing the cache makes the following Refresh fetch fresh data rather than reuse
            ' the previous result.
            Grid_DATA.CacheItem = Nothing

            ' This flag is what every filter-change handler resets, so it marks results that match
            ' the current filter values.
            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Restores every filter to its default and reloads. It discards any spawn parameters the
    ''' screen was opened with by replacing them with a new instance.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New SpawnParameters

            ' The date filter is reset to SysDate rather than emptied. Every other filter is
            ' cleared.
            .EventDateFilterDatePicker.Value = SysDate
            .FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
            .SchedulerIDFilterComboBox.SelectedValue = Nothing
            .ScheduleIDFilterComboBox.SelectedValue = Nothing
            .JobIDFilterComboBox.SelectedValue = Nothing
            .IsScheduledFilterCheckBox.IsChecked = False
            .DBSearchTextFilterTextBox.Value = Nothing

            ' Set to False because after a clear no filtered query has been run yet.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        ' IsContentShowing is passed through so the main form can take the content panel's current
        ' visibility into account.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        'Collapse the FilterPanel and move focus to the first element of the contentPanel
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL).Controls.Item(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        'Expand the FilterPanel and put focus on the first Filter-Control
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Filter-change handler template, repeated by the handlers below. Any exception is routed to
    ''' SetAbortAndClose in the same way as KeyDown.
    ''' </summary>
    Public Sub EventDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' Filter validity decides the Filter button's modal permission: Read_Write when
                ' valid, Disabled otherwise. The user cannot apply an invalid combination.
                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                ' Before initialisation only the cache is dropped. After it, the results are
                ' hidden and the clicked flag cleared, so no stale grid is shown against the new
                ' filter values.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the date handler, for the event-status filter.
    ''' </summary>
    Public Sub FilterEventStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the scheduler cascades to the two dependent filters. The schedule and job
    ''' selections are cleared, and both lists are reloaded for the newly chosen scheduler before
    ''' the usual filter-change steps run.
    ''' </summary>
    Public Sub SchedulerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Cleared first so a schedule that belongs to the previous scheduler cannot stay
                ' selected.
                .ScheduleIDFilterComboBox.SelectedValue = Nothing

                ' A failed lookup throws a ScreenDataException built from the result. The catch
                ' below turns that into abort-and-close, leaving the later steps unrun.
                FILTER_PANEL_DATA.ScheduleID_CACHEITEM = DataLayer.DBSchedule.Get(Nothing, .SchedulerIDFilterComboBox.SelectedValue)
                If FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ScheduleID_CACHEITEM)
                Else
                    ' IsSuppressEvents is raised only around the Initialize call and lowered
                    ' straight after it.
                    IsSuppressEvents = True
                    .ScheduleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Data, DBSchedule.Fields.SCHEDULEID, DBSchedule.Fields.SCHEDULENAME)
                    IsSuppressEvents = False
                    ' Marks the schedule filter Read_Write by dependency once its list has loaded
                    ' for the chosen scheduler.
                    .ScheduleIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read_Write
                End If

                .JobIDFilterComboBox.SelectedValue = Nothing

                ' The job list is filtered by the same scheduler value. It follows the same
                ' throw-on-failure and suppressed-initialise steps as the schedule list.
                FILTER_PANEL_DATA.JobID_CACHEITEM = DataLayer.DBScheduleJob.Get(True, Nothing, Nothing, .SchedulerIDFilterComboBox.SelectedValue)
                If FILTER_PANEL_DATA.JobID_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
                Else
                    IsSuppressEvents = True
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, DBScheduleJob.Fields.JOBID, DBScheduleJob.Fields.JOBDISPLAYNAME)
                    IsSuppressEvents = False
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read_Write
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the date handler, for the schedule filter. Unlike the scheduler handler, it
    ''' reloads no dependent list.
    ''' </summary>
    Public Sub ScheduleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the date handler, for the job filter.
    ''' </summary>
    Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the date handler, for the scheduled-only checkbox.
    ''' </summary>
    Public Sub IsScheduledFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the date handler, run on every change to the search text. Each edit hides
    ''' the current results until Filter is pressed.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the date against the picker's own bounds when focus leaves it. An out-of-range value
    ''' triggers a message naming the violated bound as dd/MM/yyyy and is then cleared to Nothing.
    ''' </summary>
    Public Sub EventDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields

            If .EventDateFilterDatePicker.Value < .EventDateFilterDatePicker.MinValue Then
                ShowOK($"'Event Date' cannot be before {.EventDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                .EventDateFilterDatePicker.Value = Nothing
            End If

            ' Runs after the lower-bound check, so it sees the cleared value when that check has
            ' already fired.
            If .EventDateFilterDatePicker.Value > .EventDateFilterDatePicker.MaxValue Then
                ShowOK($"'Event Date' cannot be after {.EventDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                .EventDateFilterDatePicker.Value = Nothing
            End If

        End With
    End Sub

    ''' <summary>
    ''' Runs the auto-complete procedure for the row's EventLogID and returns True on success. The
    ''' grid dispatcher ignores the returned value.
    ''' </summary>
    Friend Function AutoComplete(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
        With _cfg.Fields

            Dim success As Boolean = True
            Dim result = DataLayer.EventLog_AutoComplete.Execute(Nothing, row.Value(Fields.Grid_Columns.EventLogID))

            ' On failure the user always sees the procedure's message. The error is logged only
            ' when it is not a validation failure.
            If result.Success = False Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                ShowOK(result.UserErrorMessage)
            End If

            ' The screen refreshes whether the call succeeded or failed, so the grid reflects any
            ' partial change.
            _cfg.Refresh()

            Return success

        End With
    End Function

    ''' <summary>
    ''' Clears the blocked-until time of the row's job, keyed by JobID rather than EventLogID. It
    ''' follows the same failure handling and unconditional refresh as AutoComplete.
    ''' </summary>
    Friend Function DBScheduleJob_ClearBlockedUntilDateTime(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
        With _cfg.Fields

            Dim success As Boolean = True
            Dim result = DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.Execute(row.Value(Fields.Grid_Columns.JobID))

            If result.Success = False Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                ShowOK(result.UserErrorMessage)
            End If

            _cfg.Refresh()

            Return success

        End With
    End Function

    ''' <summary>
    ''' Resets the row's job, keyed by JobID. It uses the same failure handling, unconditional
    ''' refresh and success return as the other two row actions.
    ''' </summary>
    Friend Function DBScheduleJob_Reset(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
        With _cfg.Fields

            Dim success As Boolean = True
            Dim result = DataLayer.DBScheduleJob_Reset.Execute(row.Value(Fields.Grid_Columns.JobID))

            If result.Success = False Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                ShowOK(result.UserErrorMessage)
            End If

            _cfg.Refresh()

            Return success

        End With
    End Function

End Class

End Namespace
