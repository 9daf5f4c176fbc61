' Loads the WooCommerce import log and event log grids from the data layer, merges rows that
' previously failed to save back into the reloaded data, and saves the retry flag of changed
' import log rows. Each refresh method stores a data layer result in a shared cache item and
' throws if the call failed. It then adds bookkeeping columns, reapplies the grid's ErrorData,
' hands the table to the grid and applies permissions. The save method calls the retry procedure
' once per changed row and copies failed rows into ErrorData, so the next refresh of the log grid
' shows them again. RefreshMainFilters sets filter defaults before the screen is initialised and
' enables the filter button only when Filters_IsValid passes.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.CustomQueries
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings

Namespace WooCommerceImport.Details
Public Class DataBinder

    ''' <summary>
    ''' Screen configuration whose Fields supply every control read or written here. It is set once
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#Region " FILTERS "
    ''' <summary>
    ''' Reloads the import log grid using the four filter values. It consumes any ErrorData left by
    ''' WooCommerceImport_LogGrid_Save and clears it at the end, so each set of failed rows is
    ''' merged only once.
    ''' </summary>
    Public Sub Refresh_WooCommerceImport_LogGrid()
        With _cfg.Fields

            'refresh data
            WooCommerceImport_LogGrid_DATA.CacheItem = RENNONOR.DataLayer.WooCommerceImport_Log.Get(
                    .DateFromFilterDatePicker.Value,
                    .DateToFilterDatePicker.Value,
                    .IsCurrentErrorFilterCheckBox.IsChecked,
                    .SalesOrderWooCommerceNoFilterTextBox.Value
                )

            ' A failed fetch throws a ScreenDataException that carries the cache item, so nothing
            ' below runs and the grid is not refreshed.
            If Not WooCommerceImport_LogGrid_DATA.CacheItem.Success Then
                Throw New QUAVIRA.Common.Structures.ScreenDataException(WooCommerceImport_LogGrid_DATA.CacheItem)
            End If

            'set permissions
            .WooCommerceImport_LogGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            'load data
            Dim gridData As DataTable = WooCommerceImport_LogGrid_DATA.CacheItem.Data

            'add missing columns here
            gridData.Columns.Add(New DataColumn(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' ItemArray copies values by position, so these added columns must end up in the same
            ' order as in the grid data that ErrorData was cloned from. Otherwise the merge below
            ' would put error values in the wrong columns.
            gridData.Columns.Add(New DataColumn(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData holds rows whose save failed. Each one is matched against the freshly
            ' loaded rows by LogID.
            If .WooCommerceImport_LogGrid.ErrorData IsNot Nothing Then
                Dim errorMessages As New List(Of String)

                For Each dr As DataRow In .WooCommerceImport_LogGrid.ErrorData.Rows
                    Dim logID As Integer? = dr.Field(Of Integer?)(Fields.WooCommerceImport_LogGrid_Columns.LogID.ColumnName)

                    ' A row with a LogID overwrites the reloaded row that has the same ID, keeping
                    ' its error flag and text. If that ID is no longer in the reloaded data, a
                    ' line is collected for the message box instead.
                    If logID.HasValue Then
                        Dim existingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.WooCommerceImport_LogGrid_Columns.LogID.ColumnName) = logID Select row
                        If Not existingRows.Any Then
                            Dim errorText = dr.Field(Of String)(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The error text is cut from its first "*" onward. For example, LogID
                            ' 42 with text "Row failed * retry refused" adds the LogID column name
                            ' and 42, then "* retry refused" on the next line.
                            errorMessages.Add($"{Fields.WooCommerceImport_LogGrid_Columns.LogID.ColumnName}: {logID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")}")
                        Else
                            ' Only the first matching row is overwritten. Any further rows with
                            ' the same LogID keep their reloaded values.
                            gridData.Rows(gridData.Rows.IndexOf(existingRows(0))).ItemArray = dr.ItemArray
                        End If
                    Else
                        ' A row without a LogID has no counterpart in the database. It is added as
                        ' a new row at the top of the grid so it stays visible.
                        Dim newrow As DataRow = gridData.NewRow
                        newrow.ItemArray = dr.ItemArray
                        gridData.Rows.InsertAt(newrow, 0)
                    End If
                Next

                If errorMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorMessages.ToArray)}")
                End If

                ' The error button is shown masked when at least one error row reached the grid.
                ' For example, 3 error rows with 1 missing gives 3 > 1, so ViewMasked. 2 error
                ' rows with both missing gives 2 > 2, which is false, so Disabled. Rows without a
                ' LogID never add a message, so they always count as displayed.
                If .WooCommerceImport_LogGrid.ErrorData.Rows.Count > errorMessages.Count Then
                    Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewMasked
                Else
                    Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                ' The grid is marked dirty so the merged rows, which still carry their changed
                ' flag, are sent again by the next save.
                .WooCommerceImport_LogGrid.IsDirty = True
            Else
                Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                .WooCommerceImport_LogGrid.IsDirty = False
            End If
            ' Cleared so the same failures are not merged into a later refresh.
            .WooCommerceImport_LogGrid.ErrorData = Nothing

            'set data
            .WooCommerceImport_LogGrid.RefreshGrid(gridData)

            'and finally apply setting security
            .WooCommerceImport_LogGrid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Follows the same steps as Refresh_WooCommerceImport_LogGrid, but loads the event log without
    ''' filters and matches error rows by EventLogID.
    ''' </summary>
    Public Sub Refresh_EventLog_WooCommerceGrid()
        With _cfg.Fields

            'refresh data
            EventLog_WooCommerceGrid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_WooCommerce.Get()

            ' A failed fetch throws before the grid data or permissions are touched.
            If Not EventLog_WooCommerceGrid_DATA.CacheItem.Success Then
                Throw New QUAVIRA.Common.Structures.ScreenDataException(EventLog_WooCommerceGrid_DATA.CacheItem)
            End If

            'set permissions
            .EventLog_WooCommerceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            'load data
            Dim gridData As DataTable = EventLog_WooCommerceGrid_DATA.CacheItem.Data

            'add missing columns here
            gridData.Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If .EventLog_WooCommerceGrid.ErrorData IsNot Nothing Then
                Dim errorMessages As New List(Of String)

                For Each dr As DataRow In .EventLog_WooCommerceGrid.ErrorData.Rows
                    Dim logID As Integer? = dr.Field(Of Integer?)(Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName)

                    If logID.HasValue Then
                        ' Error rows are matched on EventLogID. An unmatched ID goes into the
                        ' message box rather than the grid.
                        Dim existingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName) = logID Select row
                        If Not existingRows.Any Then
                            Dim errorText = dr.Field(Of String)(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            errorMessages.Add($"{Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName}: {logID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")}")
                        Else
                            gridData.Rows(gridData.Rows.IndexOf(existingRows(0))).ItemArray = dr.ItemArray
                        End If
                    Else
                        Dim newrow As DataRow = gridData.NewRow
                        newrow.ItemArray = dr.ItemArray
                        gridData.Rows.InsertAt(newrow, 0)
                    End If
                Next

                If errorMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorMessages.ToArray)}")
                End If

                ' The same rule as the import log grid: masked only when the error rows outnumber
                ' the ones that could not be placed.
                If .EventLog_WooCommerceGrid.ErrorData.Rows.Count > errorMessages.Count Then
                    Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewMasked
                Else
                    Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                .EventLog_WooCommerceGrid.IsDirty = True
            Else
                Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                .EventLog_WooCommerceGrid.IsDirty = False
            End If
            .EventLog_WooCommerceGrid.ErrorData = Nothing

            'set data
            .EventLog_WooCommerceGrid.RefreshGrid(gridData)

            'and finally apply setting security
            .EventLog_WooCommerceGrid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Events are suppressed while defaults are written, so setting the filter controls does not
    ''' fire their change handlers.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            'Turn suppress events on.
            WFSV.IsSuppressEvents = True

            ' Before the screen is initialised, every filter is cleared. Once initialised, the
            ' user's current filter values are left alone.
            If Not _cfg.IsInitialised Then
                .SalesOrderWooCommerceNoFilterTextBox.Value = Nothing
                .DateFromFilterDatePicker.Value = New Date?
                .DateToFilterDatePicker.Value = New Date?
                .IsCurrentErrorFilterCheckBox.IsChecked = False
            End If

            ' A plain open with no spawn call value starts with the current-error filter ticked. A
            ' spawned open leaves it unticked.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsCurrentErrorFilterCheckBox.IsChecked = True
                End If
            End If

            'turn suppress evens back off
            WFSV.IsSuppressEvents = False

            'if the filters are valid then switch filter button on else turn it off
            If _cfg.DataBinder.Filters_IsValid Then
                ' The filter button uses the modal permission level, so invalid filters disable it
                ' without changing its design permission.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns False as soon as any filled-in filter lies outside its control's MinValue or
    ''' MaxValue. Empty filters are skipped, so all-empty filters return True. For example, an empty
    ''' date-from with a date-to beyond MaxValue returns False.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If .SalesOrderWooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderWooCommerceNoFilterTextBox.Value < .SalesOrderWooCommerceNoFilterTextBox.MinValue Then Return False
            If .SalesOrderWooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderWooCommerceNoFilterTextBox.Value > .SalesOrderWooCommerceNoFilterTextBox.MaxValue Then Return False
            If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
            If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
            If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
            If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

            Return True
        End With
    End Function
#End Region

#Region " SAVING "
    ''' <summary>
    ''' Saves changed grid records.
    ''' </summary>
    ''' <returns>true if successful</returns>
    Public Function WooCommerceImport_LogGrid_Save() As Boolean
        With _cfg.Fields

            ' Nothing is sent unless the grid is dirty. Counts are reset first so IsSuccess
            ' reflects this save alone.
            If .WooCommerceImport_LogGrid.IsDirty Then
                .WooCommerceImport_LogGrid.ResetCounts()

                ' Only rows flagged as changed and not deleted are sent. A null changed flag makes
                ' the condition false, so that row is skipped.
                For Each changedRow In (From row As DataRow In .WooCommerceImport_LogGrid.Data
                                        Where row.Field(Of Boolean?)(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ISDELETED.ColumnName)
                                        Select row)

                    'update,insert row or delete row here as appropriate
                    Dim wooCommerceImportLogRetryResult As ProcResult = RENNONOR.DataLayer.WooCommerceImport_LogRetry.Execute(changedRow.Field(Of Boolean?)(Common.DAL.Silos.WooCommerceImport_Log.Fields.ISRETRY).GetValueOrDefault(), changedRow.Field(Of Integer?)(Common.DAL.Silos.WooCommerceImport_Log.Fields.LOGID))

                    ' A failed retry marks the row with the user-facing message and error flag. A
                    ' validation failure is shown only on the row, while any other failure is also
                    ' logged by MainForm.
                    If Not wooCommerceImportLogRetryResult.Success Then
                        If wooCommerceImportLogRetryResult.IsNotValidation Then MainForm.LogScreenProcResultError(wooCommerceImportLogRetryResult)

                        changedRow.SetField(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, wooCommerceImportLogRetryResult.UserErrorMessage())
                        changedRow.SetField(Fields.WooCommerceImport_LogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' On the first failure, ErrorData is created as a Clone of the grid data,
                        ' which copies the columns but no rows. This keeps its layout equal to the
                        ' grid for the positional merge in Refresh_WooCommerceImport_LogGrid.
                        If .WooCommerceImport_LogGrid.ErrorData Is Nothing Then .WooCommerceImport_LogGrid.ErrorData = .WooCommerceImport_LogGrid.Data.Clone
                        ' ImportRow copies the row with its new error flag and text. The next
                        ' refresh puts it back on the grid after reloading.
                        .WooCommerceImport_LogGrid.ErrorData.ImportRow(changedRow)
                        .WooCommerceImport_LogGrid.ErrorCount += 1
                    Else
                        .WooCommerceImport_LogGrid.SuccessCount += 1
                    End If
                Next

            End If
            ' When the grid was not dirty, the counts are not reset, so IsSuccess reflects
            ' whatever they held before this call.
            Return .WooCommerceImport_LogGrid.IsSuccess
        End With

    End Function
#End Region

End Class
End Namespace
