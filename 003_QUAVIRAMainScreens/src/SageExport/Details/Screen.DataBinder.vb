' Loads the rows for each export grid and the event log grid on this details screen, and merges in
' any rows held in each grid's ErrorData. Every Refresh_ method follows the same path: fetch
' through RENNONOR.DataLayer into the grid's cache holder, stop with ScreenDataException if the
' fetch fails, append five state columns, overlay the ErrorData rows, then bind with RefreshGrid
' and apply permissions. ErrorData is consumed once, because each refresh clears it, so a second
' refresh shows only the fetched data. RefreshControls resets the screen flags while events are
' suppressed and then clears IsDirty. All methods reach the controls through the Configuration
' passed to the constructor.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace SageExport.Details
    Public Class DataBinder
        ''' <summary>
        ''' Source of every control and flag this binder touches. Each member reaches the screen
        ''' only through _cfg.Fields, and the grid tables are locals that are handed to the grids,
        ''' so the binder keeps no grid data of its own.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Change flag for the binder as a whole, separate from each grid's own IsDirty.
        ''' RefreshControls clears it after resetting the flags, and no code in this class sets it
        ''' to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Precondition: configuration must not be Nothing, because every method dereferences
        ''' _cfg.Fields without a check.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' While the configuration is not yet initialised, puts the pending and critical-error
        ''' flags back to False. Once IsInitialised is True, the flags are left as they are, and
        ''' only event suppression and IsDirty are touched.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed before any flag changes, so assigning the flags does not
                ' raise change handlers during the reset. Suppression is lifted only after the
                ' last assignment.
                WFSV.IsSuppressEvents = True
                ' An uninitialised screen starts with no pending task list, nothing pending and no
                ' critical error.
                If Not _cfg.IsInitialised Then
                    .HasPendingTaskList = False
                    .IsAllPending = False
                    .IsCriticalError = False
                End If
                If Not _cfg.IsInitialised Then
                    .HasPendingTaskList = False
                End If
                If Not _cfg.IsInitialised Then
                    .IsAllPending = False
                End If
                If Not _cfg.IsInitialised Then
                    .IsCriticalError = False
                End If
                ' Events must be switched back on before returning, or every later change on the
                ' screen would stay suppressed.
                WFSV.IsSuppressEvents = False
                ' Cleared last, after the reset, so that the reset itself never counts as a
                ' change.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub


        ''' <summary>
        ''' Rebuilds the customer export grid from a fresh fetch, then overlays the rows waiting in
        ''' the grid's ErrorData. Worked case: ErrorData holds IDs 5 and 9 plus one row with no ID,
        ''' and the fetch returns ID 5 only. Row 5 is overwritten in place, row 9 is reported in a
        ''' message box, and the ID-less row is inserted at the top. Because 3 error rows exceed the
        ''' 1 not found, the error button column becomes DisplayOnly.
        ''' </summary>
        Public Sub Refresh_Sage_ExportCustomerGrid()
            With _cfg.Fields
                ' The fetch result is stored in the grid's cache holder before the success check,
                ' so a failed fetch still replaces what was cached there.
                Sage_ExportCustomerGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportCustomer.Get()
                ' A failed fetch ends the refresh here. The grid stays bound to its previous data,
                ' and ErrorData is left untouched for the next attempt.
                If Not Sage_ExportCustomerGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportCustomerGrid_DATA.CacheItem, False, False)
                ' Edit is set as the runtime permission before binding. ApplyPermissionType at the
                ' end applies it together with the error button's design permission chosen below.
                .Sage_ExportCustomerGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportCustomerGrid_DATA.CacheItem.Data

                ' The five state columns are appended after the fetched columns, in this order.
                ' Error rows are copied by ItemArray below, which is positional, so ErrorData rows
                ' must carry the same column order for values to land in the right columns. The
                ' defaults mean fetched rows start as valid, not deleted, unchanged and error
                ' free.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' When ErrorData is Nothing there is nothing to overlay, so the Else branch hides
                ' the error button column and marks the grid clean.
                If .Sage_ExportCustomerGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    ' Each error row is matched to the fetched rows by ID. Rows with a matching ID
                    ' replace their match, rows without an ID are added, and IDs absent from the
                    ' fetched data are only reported.
                    For Each row As DataRow In .Sage_ExportCustomerGrid.ErrorData.Rows
                        ' Inside this With, a leading dot refers to the anonymous object that
                        ' holds the row's nullable ID, not to _cfg.Fields. That is why the column
                        ' definitions below are reached through Fields by name.
                        With New With {.sage_exportcustomerid = row.Field(Of Int32?)(Fields.Sage_ExportCustomerGrid_Columns.ID.ColumnName)}
                            If .sage_exportcustomerid IsNot Nothing Then
                                ' Comparing two Int32? values yields Nothing when either one is
                                ' Nothing, and the Where clause treats that as no match, so
                                ' fetched rows with a null ID are never picked. The query is
                                ' deferred and runs again for Any and for the index lookup.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportCustomerGrid_Columns.ID.ColumnName) = .sage_exportcustomerid Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Builds one report entry per unplaced ID: the ID column name,
                                    ' the ID, a line break, then the error text from its first "*"
                                    ' onward. For example, column ID, value 9 and the text "Check
                                    ' *Amount missing" give "ID: 9", a new line, then "*Amount
                                    ' missing".
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportCustomerGrid_Columns.ID.ColumnName, .sage_exportcustomerid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' Overwrites every column of the matching row, including the
                                    ' five state columns. The row keeps its position in the grid
                                    ' but shows the error row's values and error text. If several
                                    ' fetched rows share the ID, only the first one changes.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                ' An error row without an ID has no fetched counterpart, so a new
                                ' row is built from the table's schema and then filled from the
                                ' error row.
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' Inserting at index 0 puts ID-less rows at the top. Each later
                                ' one goes above the earlier ones, so rows A then B end up in the
                                ' order B, A.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        ' All unplaced IDs are listed in a single message after the loop rather
                        ' than one box per row, with a line break between entries.
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' The error button column is shown read-only only when at least one error row
                    ' reached the grid. Three error rows with one not found gives 3 > 1 and
                    ' DisplayOnly, while two rows with two not found hides the column.
                    If .Sage_ExportCustomerGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' The grid is flagged dirty whenever ErrorData was present, even if every
                    ' error row was reported as not found.
                    .Sage_ExportCustomerGrid.IsDirty = True
                Else
                    Fields.Sage_ExportCustomerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportCustomerGrid.IsDirty = False
                End If
                ' ErrorData is cleared on both paths so the same errors are not merged again on
                ' the next refresh.
                .Sage_ExportCustomerGrid.ErrorData = Nothing

                ' Binding happens only after the merge, so the grid receives the final table.
                ' Permissions are applied afterwards so they cover the rebound rows and the error
                ' button setting chosen above.
                .Sage_ExportCustomerGrid.RefreshGrid(dt, Nothing)
                .Sage_ExportCustomerGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Same steps as Refresh_Sage_ExportCustomerGrid, applied to the supplier export grid with
        ''' its own ID column and ErrorData. A change to the merge rules in one Refresh_ method
        ''' needs repeating in the others to keep the grids consistent.
        ''' </summary>
        Public Sub Refresh_Sage_ExportSupplierGrid()
            With _cfg.Fields
                Sage_ExportSupplierGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportSupplier.Get()
                ' On failure nothing below runs, so the supplier grid's ErrorData survives for a
                ' later refresh.
                If Not Sage_ExportSupplierGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportSupplierGrid_DATA.CacheItem, False, False)
                .Sage_ExportSupplierGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportSupplierGrid_DATA.CacheItem.Data

                ' Rows created later by dt.NewRow also start with these defaults, until their
                ' ItemArray is overwritten from an error row.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Sage_ExportSupplierGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .Sage_ExportSupplierGrid.ErrorData.Rows
                        ' The nullable read turns a DBNull ID in the error row into Nothing, which
                        ' sends that row down the insert branch instead of the lookup.
                        With New With {.sage_exportsupplierid = row.Field(Of Int32?)(Fields.Sage_ExportSupplierGrid_Columns.ID.ColumnName)}
                            If .sage_exportsupplierid IsNot Nothing Then
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportSupplierGrid_Columns.ID.ColumnName) = .sage_exportsupplierid Select r)
                                ' An ID that is no longer in the fresh supplier data cannot be
                                ' placed, so its error is collected for the message rather than
                                ' dropped.
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportSupplierGrid_Columns.ID.ColumnName, .sage_exportsupplierid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' dt.Rows(index) is the same row object as existingRows(0);
                                    ' the index lookup only locates it before its values are
                                    ' replaced.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' New rows go in above all fetched rows, so they are visible first
                                ' after binding.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' ID-less rows never enter rowsNotFound, so they always count as placed. One
                    ' ID-less row plus one unplaced ID gives 2 > 1 and keeps the button visible.
                    If .Sage_ExportSupplierGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    .Sage_ExportSupplierGrid.IsDirty = True
                Else
                    Fields.Sage_ExportSupplierGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportSupplierGrid.IsDirty = False
                End If
                ' Cleared whether or not errors were present, so each ErrorData set is shown at
                ' most once.
                .Sage_ExportSupplierGrid.ErrorData = Nothing

                .Sage_ExportSupplierGrid.RefreshGrid(dt, Nothing)
                ' Runs after RefreshGrid so the Edit runtime permission and the button column
                ' setting reach the newly bound supplier rows.
                .Sage_ExportSupplierGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Sales invoice export grid, following the same sequence as the customer grid. Only the
        ''' data-layer call, the column definitions and the target grid differ.
        ''' </summary>
        Public Sub Refresh_Sage_ExportSalesInvoiceGrid()
            With _cfg.Fields
                Sage_ExportSalesInvoiceGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportSalesInvoice.Get()
                ' The exception carries the failed cache item, and the grid is not rebound.
                If Not Sage_ExportSalesInvoiceGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportSalesInvoiceGrid_DATA.CacheItem, False, False)
                .Sage_ExportSalesInvoiceGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportSalesInvoiceGrid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' Error text defaults to an empty string rather than DBNull, so fetched rows start
                ' with blank error text.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Sage_ExportSalesInvoiceGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .Sage_ExportSalesInvoiceGrid.ErrorData.Rows
                        With New With {.sage_exportsalesinvoiceid = row.Field(Of Int32?)(Fields.Sage_ExportSalesInvoiceGrid_Columns.ID.ColumnName)}
                            If .sage_exportsalesinvoiceid IsNot Nothing Then
                                ' Matching scans every fetched row for each error row, so the work
                                ' grows with fetched rows times error rows.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportSalesInvoiceGrid_Columns.ID.ColumnName) = .sage_exportsalesinvoiceid Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The report keeps only the part of the error text from the
                                    ' first "*" onward; any text before it is left out of the
                                    ' message.
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportSalesInvoiceGrid_Columns.ID.ColumnName, .sage_exportsalesinvoiceid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' Values are copied position by position, so a difference in
                                    ' column order between ErrorData and dt would place values
                                    ' under the wrong headings.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' A row added here has no fetched counterpart and is distinguished
                                ' only by its position at the top and by the values copied from
                                ' the error row.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' Compares the error rows that reached the grid with those that could not be
                    ' placed, to decide whether the button column is shown.
                    If .Sage_ExportSalesInvoiceGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' Dirty whenever errors were overlaid, so the grid is treated as holding
                    ' pending values rather than a plain fetch.
                    .Sage_ExportSalesInvoiceGrid.IsDirty = True
                Else
                    Fields.Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportSalesInvoiceGrid.IsDirty = False
                End If
                .Sage_ExportSalesInvoiceGrid.ErrorData = Nothing

                ' The grid receives the merged table, with fetched rows, overwritten rows and new
                ' rows at the top together.
                .Sage_ExportSalesInvoiceGrid.RefreshGrid(dt, Nothing)
                .Sage_ExportSalesInvoiceGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Client receipt export grid, with the same fetch, merge, bind and permission steps as the
        ''' other export grids.
        ''' </summary>
        Public Sub Refresh_Sage_ExportClientReceiptGrid()
            With _cfg.Fields
                Sage_ExportClientReceiptGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportClientReceipt.Get()
                If Not Sage_ExportClientReceiptGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportClientReceiptGrid_DATA.CacheItem, False, False)
                ' The runtime permission is set before the merge and applied only after binding at
                ' the end.
                .Sage_ExportClientReceiptGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportClientReceiptGrid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' Added before the merge so that the error rows' text and flag values have columns
                ' to land in.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Sage_ExportClientReceiptGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .Sage_ExportClientReceiptGrid.ErrorData.Rows
                        With New With {.sage_exportclientreceiptid = row.Field(Of Int32?)(Fields.Sage_ExportClientReceiptGrid_Columns.ID.ColumnName)}
                            If .sage_exportclientreceiptid IsNot Nothing Then
                                ' A fetched receipt row with a null ID never matches, because the
                                ' comparison yields Nothing and the Where clause drops it.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportClientReceiptGrid_Columns.ID.ColumnName) = .sage_exportclientreceiptid Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportClientReceiptGrid_Columns.ID.ColumnName, .sage_exportclientreceiptid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' The first match is overwritten in place, so the receipt
                                    ' keeps its place in the grid.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' ID-less error rows are placed at the top, in reverse of their
                                ' order in ErrorData.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        ' Shown only when at least one ID could not be placed, after every error
                        ' row has been processed.
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' Button column visible, read-only, when placed rows outnumber unplaced ones,
                    ' and hidden otherwise.
                    If .Sage_ExportClientReceiptGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    .Sage_ExportClientReceiptGrid.IsDirty = True
                Else
                    Fields.Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportClientReceiptGrid.IsDirty = False
                End If
                ' Consumed here so that a later refresh of this grid shows only fetched data.
                .Sage_ExportClientReceiptGrid.ErrorData = Nothing

                .Sage_ExportClientReceiptGrid.RefreshGrid(dt, Nothing)
                ' Applies the Edit runtime permission and the chosen button permission to the
                ' rebound grid.
                .Sage_ExportClientReceiptGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Supplier invoice export grid, following the same sequence as the customer grid with its
        ''' own data-layer call and columns.
        ''' </summary>
        Public Sub Refresh_Sage_ExportSupplierInvoiceGrid()
            With _cfg.Fields
                Sage_ExportSupplierInvoiceGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportSupplierInvoice.Get()
                ' Nothing is merged or bound after a failed fetch, so the grid keeps its last data
                ' and its ErrorData.
                If Not Sage_ExportSupplierInvoiceGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportSupplierInvoiceGrid_DATA.CacheItem, False, False)
                .Sage_ExportSupplierInvoiceGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportSupplierInvoiceGrid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' All five state columns exist before any ItemArray copy, because those copies are
                ' positional.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Sage_ExportSupplierInvoiceGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .Sage_ExportSupplierInvoiceGrid.ErrorData.Rows
                        With New With {.sage_exportsupplierinvoiceid = row.Field(Of Int32?)(Fields.Sage_ExportSupplierInvoiceGrid_Columns.ID.ColumnName)}
                            If .sage_exportsupplierinvoiceid IsNot Nothing Then
                                ' Looks up fetched invoice rows by ID. The query is deferred and
                                ' is evaluated again by Any and by the index lookup.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportSupplierInvoiceGrid_Columns.ID.ColumnName) = .sage_exportsupplierinvoiceid Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Each unplaced invoice ID becomes one report line: column
                                    ' name, ID, a line break, then the error text from "*" onward.
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportSupplierInvoiceGrid_Columns.ID.ColumnName, .sage_exportsupplierinvoiceid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' Replaces the values of the first invoice row with this ID,
                                    ' including its state and error columns.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' With no ID to look up, the row is added at the top instead.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' For example, 4 error rows with 4 unplaced gives 4 > 4 as false, so the
                    ' button column is hidden.
                    If .Sage_ExportSupplierInvoiceGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' The grid is marked dirty because error rows were overlaid, regardless of how
                    ' many were placed.
                    .Sage_ExportSupplierInvoiceGrid.IsDirty = True
                Else
                    Fields.Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportSupplierInvoiceGrid.IsDirty = False
                End If
                ' Cleared so that the next refresh does not reapply these errors.
                .Sage_ExportSupplierInvoiceGrid.ErrorData = Nothing

                .Sage_ExportSupplierInvoiceGrid.RefreshGrid(dt, Nothing)
                ' Permissions are applied after RefreshGrid so they cover the rows just bound.
                .Sage_ExportSupplierInvoiceGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Journal export grid, following the same fetch, merge, bind and permission steps as the
        ''' other export grids.
        ''' </summary>
        Public Sub Refresh_Sage_ExportJournalGrid()
            With _cfg.Fields
                Sage_ExportJournalGrid_DATA.CacheItem = RENNONOR.DataLayer.Sage_ExportJournal.Get()
                ' A failed journal fetch stops here before any columns are added or errors merged.
                If Not Sage_ExportJournalGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Sage_ExportJournalGrid_DATA.CacheItem, False, False)
                .Sage_ExportJournalGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = Sage_ExportJournalGrid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.Sage_ExportJournalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportJournalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportJournalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' The journal table gains the same five state columns as the other grids, with the
                ' same defaults.
                dt.Columns.Add(New DataColumn(Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Sage_ExportJournalGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .Sage_ExportJournalGrid.ErrorData.Rows
                        With New With {.sage_exportjournalid = row.Field(Of Int32?)(Fields.Sage_ExportJournalGrid_Columns.ID.ColumnName)}
                            If .sage_exportjournalid IsNot Nothing Then
                                ' Selects fetched journal rows whose ID equals the error row's ID;
                                ' a null on either side never matches.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.Sage_ExportJournalGrid_Columns.ID.ColumnName) = .sage_exportjournalid Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Sage_ExportJournalGrid_Columns.ID.ColumnName, .sage_exportjournalid, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' Only the first matching journal row is updated.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' An ID-less journal error row is placed at index 0.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        ' One message lists every journal ID that could not be placed, separated
                        ' by line breaks.
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' Shows the button column when at least one journal error row was placed,
                    ' including ID-less ones.
                    If .Sage_ExportJournalGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' Dirty because ErrorData was overlaid onto the journal rows.
                    .Sage_ExportJournalGrid.IsDirty = True
                Else
                    Fields.Sage_ExportJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Sage_ExportJournalGrid.IsDirty = False
                End If
                ' ErrorData is consumed on both paths.
                .Sage_ExportJournalGrid.ErrorData = Nothing

                .Sage_ExportJournalGrid.RefreshGrid(dt, Nothing)
                ' Runs last so the chosen button permission and the Edit runtime permission apply
                ' to the bound journal rows.
                .Sage_ExportJournalGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Event log grid, following the same sequence but matching rows on the EventLogID column
        ''' instead of an ID column.
        ''' </summary>
        Public Sub Refresh_EventLog_SageGrid()
            With _cfg.Fields
                EventLog_SageGrid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_Sage.Get()
                ' Throws before the table is touched when the event log fetch fails.
                If Not EventLog_SageGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(EventLog_SageGrid_DATA.CacheItem, False, False)
                .EventLog_SageGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

                'add columns to DataTable for control properties...
                Dim dt As DataTable = EventLog_SageGrid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.EventLog_SageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.EventLog_SageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.EventLog_SageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.EventLog_SageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' The event log table gains the same five state columns, so its error rows use the
                ' same positional layout.
                dt.Columns.Add(New DataColumn(Fields.EventLog_SageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .EventLog_SageGrid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each row As DataRow In .EventLog_SageGrid.ErrorData.Rows
                        ' The anonymous member is named PlanningTransporterReferenceId but holds
                        ' the row's EventLogID value; every use below refers to that value.
                        With New With {.PlanningTransporterReferenceId = row.Field(Of Int32?)(Fields.EventLog_SageGrid_Columns.EventLogID.ColumnName)}
                            If .PlanningTransporterReferenceId IsNot Nothing Then
                                ' Matching is on EventLogID, and a null EventLogID on either side
                                ' never matches.
                                Dim existingRows = (From r As DataRow In dt.Rows.Cast(Of Object)() Where r.Field(Of Int32?)(Fields.EventLog_SageGrid_Columns.EventLogID.ColumnName) = .PlanningTransporterReferenceId Select r)
                                If Not existingRows.Any Then
                                    Dim errorMessage As String = row.Field(Of String)(Fields.EventLog_SageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Report entries for this grid start with the EventLogID
                                    ' column name rather than ID.
                                    rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.EventLog_SageGrid_Columns.EventLogID.ColumnName, .PlanningTransporterReferenceId, Chr(13) & Chr(10), errorMessage.Substring(errorMessage.IndexOf("*")) & Chr(13) & Chr(10) & "" & ""))
                                Else
                                    'take the index of the first one in the result set...
                                    'and insert the row at the same index in this structure...
                                    Dim index As Int32 = dt.Rows.IndexOf(existingRows(0))
                                    ' The first event log row with this EventLogID takes the error
                                    ' row's values.
                                    dt.Rows(index).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = row.ItemArray
                                ' Error rows without an EventLogID are added at the top of the
                                ' event log grid.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        End With
                    Next

                    If rowsNotFound.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                    End If

                    ' Same visibility rule as the export grids: shown only when placed error rows
                    ' outnumber unplaced ones.
                    If .EventLog_SageGrid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.EventLog_SageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DisplayOnly
                    Else
                        Fields.EventLog_SageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    .EventLog_SageGrid.IsDirty = True
                Else
                    Fields.EventLog_SageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .EventLog_SageGrid.IsDirty = False
                End If
                ' Cleared so the event log errors are merged only once.
                .EventLog_SageGrid.ErrorData = Nothing

                .EventLog_SageGrid.RefreshGrid(dt, Nothing)
                ' Applies permissions to the rebound event log grid, including the error button
                ' setting chosen above.
                .EventLog_SageGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub


    End Class
End Namespace
