Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Screens.EventLog.List.Fields

Namespace EventLog.List
    ''' <summary>
    ''' Moves data between the data layer and the screen: fills the filter lists, checks filter
    ''' validity and builds the grid feed. Configuration.Refresh reads IsDirty to force the filter
    ''' lists to reload.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Loads the event log and keeps the rows that match the filters: the event date, status,
        ''' scheduler, schedule, job, scheduled events only, and the search text in the job,
        ''' schedule, status, event type or user name.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            ' The full event log is fetched on every call and filtered here in memory; a failed
            ' fetch is thrown as ScreenDataException.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_List.Get()

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            ' A filter whose control yields no value is skipped in the loop below; the check box
            ' counts as unchecked when its state is unknown.
            Dim eventDate As Date? = fld.EventDateFilterDatePicker.Value
            Dim eventStatusID As Integer? = fld.FilterEventStatusIDFilterComboBox.SelectedValue
            Dim schedulerID As Integer? = fld.SchedulerIDFilterComboBox.SelectedValue
            Dim scheduleID As Integer? = fld.ScheduleIDFilterComboBox.SelectedValue
            Dim jobID As Integer? = fld.JobIDFilterComboBox.SelectedValue
            Dim isScheduled As Boolean = fld.IsScheduledFilterCheckBox.IsChecked.GetValueOrDefault
            Dim searchText As String = If(CStr(fld.DBSearchTextFilterTextBox.Value), "").Trim.ToUpperInvariant

            ' Clone copies only the columns, so the result starts empty and ImportRow copies each
            ' kept row with its values.
            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data.Clone
            For Each row As DataRow In Grid_DATA.CacheItem.Data.Rows
                ' The picker's time of day is dropped before comparing with EVENTDATE, and a row
                ' with a null EVENTDATE never matches a set date. The ID filters use Nullable
                ' Equals, so a null ID in the row fails any ID filter that is set.
                If eventDate.HasValue AndAlso Not eventDate.Value.Date.Equals(row.Field(Of Date?)(EventLog_List.Fields.EVENTDATE)) Then Continue For
                If eventStatusID.HasValue AndAlso Not eventStatusID.Equals(row.Field(Of Integer?)(EventLog_List.Fields.FILTEREVENTSTATUSID)) Then Continue For
                If schedulerID.HasValue AndAlso Not schedulerID.Equals(row.Field(Of Integer?)(EventLog_List.Fields.SCHEDULERID)) Then Continue For
                If scheduleID.HasValue AndAlso Not scheduleID.Equals(row.Field(Of Integer?)(EventLog_List.Fields.SCHEDULEID)) Then Continue For
                If jobID.HasValue AndAlso Not jobID.Equals(row.Field(Of Integer?)(EventLog_List.Fields.JOBID)) Then Continue For
                ' This filter only narrows: unchecked keeps every row, checked keeps rows whose
                ' ISSCHEDULED is True, with null read as False.
                If isScheduled AndAlso Not row.Field(Of Boolean?)(EventLog_List.Fields.ISSCHEDULED).GetValueOrDefault Then Continue For
                If searchText <> "" Then
                    ' Joins the five text columns with spaces, nulls as empty, and does an
                    ' upper-case substring match. Example: the search " back " becomes "BACK" and
                    ' keeps a row whose job is "Nightly Backup"; because of the joining spaces a
                    ' search can also span two neighbouring columns.
                    Dim text = String.Join(" ", {EventLog_List.Fields.JOBDISPLAYNAME, EventLog_List.Fields.SCHEDULENAME, EventLog_List.Fields.COMPOSITEEVENTSTATUSNAME, EventLog_List.Fields.EVENTTYPENAME, EventLog_List.Fields.USERNAME}.Select(Function(c) If(row.Field(Of String)(c), ""))).ToUpperInvariant
                    If Not text.Contains(searchText) Then Continue For
                End If
                gridFeedDataTable.ImportRow(row)
            Next

            ' These columns are added after the rows are imported; each existing row takes the
            ' column's DefaultValue, so every row starts valid, not deleted, unchanged, without
            ' error flag and with empty error text.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' The error button column is hidden and the grid's dirty flag and error data are
            ' cleared before the new data goes in.
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            ' Permissions are applied after RefreshGrid, so the Enabled runtime permission set
            ' above takes effect on the loaded grid.
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' Change events stay suppressed while the filters are reset and refilled, and the
            ' Finally turns them back on even when a fetch throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Filter values go back to their defaults only before the screen is initialised; later
            ' calls keep the user's choices while the lists reload.
            If Not _cfg.IsInitialised Then
                fld.EventDateFilterDatePicker.Value = RENNONOR.SysDate
                fld.FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
                fld.SchedulerIDFilterComboBox.SelectedValue = Nothing
                fld.ScheduleIDFilterComboBox.SelectedValue = Nothing
                fld.JobIDFilterComboBox.SelectedValue = Nothing
                fld.IsScheduledFilterCheckBox.IsChecked = False
                fld.DBSearchTextFilterTextBox.Value = Nothing
            End If

            FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM = RENNONOR.DataLayer.EventStatus.Get
            If Not FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM)
            fld.FilterEventStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Data, "EVENTSTATUSID", "EVENTSTATUSNAME")

            FILTER_PANEL_DATA.SchedulerID_CACHEITEM = RENNONOR.DataLayer.DBScheduler_List.Get
            If Not FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SchedulerID_CACHEITEM)
            fld.SchedulerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Data, DBScheduler_List.Fields.SCHEDULERID, DBScheduler_List.Fields.SCHEDULERNAME)

            ' The schedule and job lists are fetched for the scheduler currently selected, so they
            ' narrow to it, or get Nothing when none is selected; they read its SelectedValue
            ' after the scheduler combo box has been filled.
            FILTER_PANEL_DATA.ScheduleID_CACHEITEM = RENNONOR.DataLayer.DBSchedule.Get(Nothing, fld.SchedulerIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ScheduleID_CACHEITEM)
            fld.ScheduleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Data, DBSchedule.Fields.SCHEDULEID, DBSchedule.Fields.SCHEDULENAME)

            FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.DBScheduleJob.Get(True, Nothing, Nothing, fld.SchedulerIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
            fld.JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, DBScheduleJob.Fields.JOBID, DBScheduleJob.Fields.JOBDISPLAYNAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs outside the Try, so a failed fetch leaves the Filter button as it was;
            ' otherwise the button is hidden whenever the filters are invalid.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Only the event date is checked: it must lie between the picker's MinValue and MaxValue
        ''' inclusive, and every other filter is accepted as it stands.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim fld = _cfg.Fields

            If fld.EventDateFilterDatePicker.Value < fld.EventDateFilterDatePicker.MinValue OrElse
            fld.EventDateFilterDatePicker.Value > fld.EventDateFilterDatePicker.MaxValue Then Return False

            Return True
        End Function

    End Class
End Namespace
