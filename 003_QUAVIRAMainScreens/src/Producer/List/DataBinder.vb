Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Producer.List.Fields

Namespace Producer.List
    ''' <summary>
    ''' Loads the producer grid from the data layer and writes its changes back. Rows that fail to
    ''' save are carried into the next load so they can be seen and saved again.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Refresh reads this flag to decide whether the filters must be reloaded.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            ' The search box text is passed as the filter, and the result is cached in Grid_DATA.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Producer_List.Get(fld.DBSearchTextFilterTextBox.Value, False)

            ' A failed load throws, and the screen's Refresh catch turns that into an abort and
            ' close.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' Adds the five bookkeeping columns the grid uses to track each row. Their defaults
            ' make every loaded row valid, not deleted, unchanged and free of errors, with empty
            ' error text.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Rows that failed to save come back from ErrorData in place of the rows just loaded.
            If fld.Grid.ErrorData IsNot Nothing Then
                For Each errorRow As DataRow In fld.Grid.ErrorData.Rows
                    Dim errorID = errorRow.Field(Of Integer?)(Grid_Columns.ProducerID.ColumnName)
                    ' Rows are matched on ProducerID. An error row with no ID, such as a new
                    ' producer that failed to save, never matches, so it is inserted at the top.
                    Dim dr = (From row As DataRow In gridFeedDataTable.Rows
                              Where errorID.HasValue AndAlso row.Field(Of Integer?)(Grid_Columns.ProducerID.ColumnName) = errorID
                              Select row).FirstOrDefault
                    If dr IsNot Nothing Then
                        ' ItemArray copies by position, so the error row's values, flags and error
                        ' text replace the loaded row. For example, a failed rename of producer 42
                        ' shows the unsaved name again.
                        dr.ItemArray = errorRow.ItemArray
                    Else
                        Dim newRow = gridFeedDataTable.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        gridFeedDataTable.Rows.InsertAt(newRow, 0)
                    End If
                Next
                ' When error rows are present, the error button column shows and the grid stays
                ' dirty, so the next save retries them. Otherwise the button is hidden and the
                ' grid starts clean.
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                fld.Grid.IsDirty = True
            Else
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                fld.Grid.IsDirty = False
            End If

            ' ErrorData is cleared after the merge so a later refresh does not bring the same
            ' errors back.
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' The search text is cleared only on the first load, and events are suppressed
            ' meanwhile so its TextChanged handler does not fire.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                fld.DBSearchTextFilterTextBox.Value = Nothing
            End If

            WFSV.IsSuppressEvents = False

            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        Public Function Filters_IsValid() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Deletes the rows marked for deletion, then saves the changed rows. A changed row keeps
        ''' the producer's full notes, which the list only shows shortened.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            Dim f As Fields = _cfg.Fields

            ' With nothing changed, the outcome of the last save is returned without calling the
            ' data layer.
            If Not f.Grid.IsDirty Then
                Return f.Grid.IsSuccess
            End If

            ' The success and error counts restart at zero for this save.
            f.Grid.ResetCounts()

            ' Deletes run before saves, and each row's result is recorded as it completes.
            For Each deletedRow As DataRow In From dr In f.Grid.Data Where dr.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select dr
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.Producer.Delete(deletedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERID))
                Grid_SaveResult(f, deletedRow, result)
            Next

            ' Rows that are both changed and marked deleted are skipped here, since the loop above
            ' already deleted them.
            For Each changedRow As DataRow In From cr In f.Grid.Data Where cr.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault AndAlso Not cr.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select cr
                Dim producerID = changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERID)
                ' Notes stay Nothing for a row without an ID, and also when the lookup fails or
                ' does not return a single row. Save then receives Nothing.
                Dim notes As String = Nothing
                If producerID.HasValue Then
                    Dim producer = RENNONOR.DataLayer.Producer.Get(producerID)
                    If producer.Success AndAlso producer.IsSingleRow Then notes = producer.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Producer.Fields.NOTES, True)
                End If
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.Producer.Save(
                    changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Producer_List.Fields.ISACTIVE).GetValueOrDefault,
                    producerID,
                    changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME),
                    notes)
                Grid_SaveResult(f, changedRow, result)
            Next

            Return f.Grid.IsSuccess
        End Function

        ''' <summary>
        ''' Records one row's result. On failure, only non-validation errors are logged. The error
        ''' text and flag are set on the row before it is imported, so the copy in ErrorData carries
        ''' them. ErrorData is created on the first failure as an empty copy of the grid table's
        ''' structure, and Refresh_Grid later merges it back.
        ''' </summary>
        Private Sub Grid_SaveResult(f As Fields, row As DataRow, result As QUAVIRA.Common.DAL.Framework.ProcResult)
            If Not result.Success Then
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                row.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                row.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                f.Grid.ErrorData.ImportRow(row)
                f.Grid.ErrorCount += 1
            Else
                f.Grid.SuccessCount += 1
            End If
        End Sub

    End Class
End Namespace
