Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockLocation.List
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Property IsDirty As Boolean = False

    Public Sub Refresh_Grid()

        With _cfg.Fields

            ' 1. READ DATA ------------------------------------------------------------------------ 

            ' Refresh grid reference combos
            RefreshGridCombos_Grid()

            ' Get grid data
            RefreshGridCombos_Grid()
            Grid_DATA.CacheItem = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDFilterComboBox.SelectedValue)
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

            ' 2. FORMAT DATA ---------------------------------------------------------------------- 

            ' Set data permissions
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Write

            ' Add virtual columns
            Dim dt As DataTable = Grid_DATA.CacheItem.Data
            ' Rows already in the table take each DefaultValue, so freshly read rows start valid,
            ' unchanged, not deleted and error-free.
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Check for row errors (edit errors)
            If .Grid.ErrorData IsNot Nothing Then

                ' There are row errors (inserts/updates that failed on save and which due to the size of the ErrorGrid could not be
                ' shown in the Grid.ErrorDialog

                ' We need to see if the row that caused the error still exists in the Grid.Data
                ' (it may have been updated by someone else or deleted in the meantime)
                Dim errors As New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows

                    ' A null ID means the row was never stored, so it is treated as a failed
                    ' insert.
                    Dim errorRowID As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.StockLocationID.ColumnName)

                    ' Does the row have an ID (indicating it is an UPDATED row)
                    If errorRowID IsNot Nothing Then
                        ' Get grid DataRow that errored (if present, this row will be updated) 
                        Dim updatingRows = (From row As DataRow In dt.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.StockLocationID.ColumnName) = errorRowID).Select(Function(row) row)
                        ' Rows are matched only by StockLocationID. If the row has since been
                        ' deleted, its error cannot be shown in the grid and is listed in a
                        ' message instead.
                        If Not updatingRows.Any Then
                            ' Grid row no longer exists, add it to the list
                            Dim msg As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            errors.Add(String.Format("{0}: {1}{2}{3}",
                                                     Fields.Grid_Columns.StockLocationID.ColumnName, errorRowID, vbCrLf,
                                                     msg.Substring(msg.IndexOf("*")) & vbCrLf & ""))
                        Else
                            ' Grid row exists - update the data row with the latest values
                            dt.Rows.Item(dt.Rows.IndexOf(updatingRows.ElementAt(0))).ItemArray = errorRow.ItemArray
                        End If

                    Else
                        ' Error row is a row that could not INSERT, indicating that the ErrorData
                        ' contains all our INSERTED records. Add the row back to the grid.
                        Dim insertedRow As DataRow = dt.NewRow
                        insertedRow.ItemArray = errorRow.ItemArray
                        ' Index 0 puts restored inserts at the top, above the reloaded rows.
                        dt.Rows.InsertAt(insertedRow, 0)
                    End If
                Next

                If errors.Count > 0 Then
                    ' Some rows could not be displayed in the grid
                    ' This is happening due to data being keyed based on the StockLocationID
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer " & _
                                         "exists. The related grid row may have been updated or deleted by another user.{0}" & _
                                         "Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errors.ToArray)), False)
                End If

                ' Show the error button
                If .Grid.ErrorData.Rows.Count > errors.Count Then
                    ' The error button is shown only if at least one error row reached the grid.
                    ' For example, with 3 error rows of which 2 no longer exist, 3 > 2 and the
                    ' button shows. With 2 rows and 2 missing, it stays hidden.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                ' Grid is still invalid until these row errors are resolved
                .Grid.IsInsertable = False
                ' Keeping the grid dirty makes the next save send the restored rows again.
                .Grid.IsDirty = True


            Else
                ' No row errors - make the errors column disappear if it is present
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                ' Grid is clean and can insert rows
                .Grid.IsInsertable = True
                .Grid.IsDirty = False

            End If

            ' Reset the ErrorGrid so all the data mapped from it has been deleted
            .Grid.ErrorData = Nothing

            ' 3. REFRESH UI ---------------------------------------------------------------------- 

            ' Present grid data
            .Grid.RefreshGrid(dt, Nothing)

            ' Reset control and all children controls to their base permissions
            .Grid.ControlPermissions.ApplyPermissionType()


        End With

    End Sub

    Private Sub RefreshGridCombos_Grid()

        ' Get grid reference data
        With _cfg.Fields
            ' Only supplier and owner locations are listed. The filter combo requests the same
            ' flags, so the grid and the filter offer the same locations.
            Grid_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
            If Not Grid_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.LocationID_CACHEITEM)
            .Grid.SetComboData(.Grid_Columns.LocationID, Grid_DATA.LocationID_CACHEITEM?.Data)
        End With

    End Sub

    Public Sub RefreshMainFilters()

        With _cfg.Fields


            ' Prevent event code from firing erroneously
            WFSV.IsSuppressEvents = True
            Try

            ' SET DESIRED STATE

            If Not _cfg.IsInitialised Then
                ' Reset filters to defaults
                .LocationIDFilterComboBox.SelectedValue = Nothing
            End If


            ' REFERENCE DATA

            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)


            ' FILTERS

            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            Finally
            ' Release the event block - any event codes now fire an update to the data-state
            WFSV.IsSuppressEvents = False
            End Try

            ' PLACE FILTER BY STATUS - MOVED TO FILTERS_IsValid

            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Run
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End With

    End Sub

    ''' <summary>
    ''' There are no filter rules yet, so this always returns True and the filter button is always
    ''' writable.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            Return True

        End With

    End Function

    Public Function Grid_Save() As Boolean

        With _cfg.Fields


            If .Grid.IsDirty Then

                ' Counts are reset only when there is something to save, so a save with no changes
                ' returns the result of the previous counts.
                .Grid.ResetCounts()

                ' 1. DELETE THE DELETED ROWS
                For Each deletedRow As DataRow In (From r As DataRow In .Grid.Data
                                                   Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
                                                   Select r)

                    ' Delete LOCATION
                    Dim resultDelete As ProcResult = RENNONOR.DataLayer.StockLocation.Delete(deletedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID))

                    ' Handle notifications
                    If Not resultDelete.Success Then
                        ' Only failures that are not validation failures are logged. Validation
                        ' messages reach the user only through the row's error text.
                        If resultDelete.IsNotValidation Then MainForm.LogScreenProcResultError(resultDelete, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\StockLocation\StockLocation.List\DataBinder.vb", NameOf(Grid_Save))
                        deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, resultDelete.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' The first failure creates an empty copy of the grid's schema. Later
                        ' failures are added to it, and Refresh_Grid reads it back once and then
                        ' clears it.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If

                Next

                ' 2. SAVE THE CHANGED ROWS
                For Each changedRow As DataRow In (From r As DataRow In .Grid.Data
                                                   Where (r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True) AndAlso
                                                         (r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                                                   Select r)

                    ' Save LOCATION
                    Dim resultSave As ProcResult = RENNONOR.DataLayer.StockLocation.Save(changedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.LOCATIONID),
                                                                                changedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID),
                                                                                changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                                                                                )

                    ' Handle notifications
                    If Not resultSave.Success Then
                        ' A failed row keeps its values and is copied to ErrorData, so it
                        ' reappears on the next refresh.
                        If resultSave.IsNotValidation Then MainForm.LogScreenProcResultError(resultSave, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\StockLocation\StockLocation.List\DataBinder.vb", NameOf(Grid_Save))
                        changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, resultSave.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(changedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If

                Next

            End If

            ' The counts and ErrorData set above are what the caller uses to report the outcome.
            Return .Grid.IsSuccess

        End With

    End Function

End Class
End Namespace
