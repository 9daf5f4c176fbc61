' Loads client type rows into the list grid and saves changed rows back through the data layer.
' Refresh_Grid adds hidden helper columns to the loaded table. If the previous save left failed
' rows in Grid.ErrorData, Refresh_Grid merges them back so their unsaved values and error text
' stay visible. Grid_Save writes each changed row that is not flagged as deleted, and it collects
' failures into Grid.ErrorData for the next Refresh_Grid.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace ClientType.List

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' When True, Grid_RefreshControlPermissions treats the screen as modal, whatever the
        ''' grid's own flag says.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Method to populate the grid
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim f As Fields = _cfg.Fields
            Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientType.Get()
            ' A failed fetch is raised as a ScreenDataException for the caller to turn into an
            ' abort.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            f.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Dim gridData As DataTable = Grid_DATA.CacheItem.Data
            With gridData
                ' The helper columns must exist before the error rows are merged. ErrorData is
                ' cloned from the grid's data, which already has these columns, so whole
                ' ItemArrays can be copied across. Defaults start each loaded row as valid, not
                ' deleted, unchanged and error-free.
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            End With

            If f.Grid.ErrorData IsNot Nothing Then 'In the event of a error on save
                Dim failedRowKeys As New List(Of String)
                For Each row As DataRow In f.Grid.ErrorData.Rows
                    Dim built As New With {
                        .ClientTypeID = row.Field(Of Integer?)(Fields.Grid_Columns.ClientTypeID.ColumnName)
                    }

                    If built.ClientTypeID IsNot Nothing Then
                        Dim existing = gridData.Rows.Cast(Of DataRow).Where(Function(r) _
                            r.Field(Of Integer?)(Fields.Grid_Columns.ClientTypeID.ColumnName) = built.ClientTypeID)

                        If existing.Select(Function(r) r).Any Then
                            ' A failed row whose ClientTypeID is still loaded replaces that row
                            ' entirely, so the user sees their unsaved values and error text, not
                            ' the stored values.
                            gridData.Rows(gridData.Rows.IndexOf(existing(0))).ItemArray = row.ItemArray
                        Else
                            Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                            ' The row key and the part of the error text from "*" onward are kept
                            ' for the summary message shown below.
                            failedRowKeys.Add($"{Fields.Grid_Columns.ClientTypeID.ColumnName}: {built.ClientTypeID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")}")
                        End If
                    Else
                        ' A failed row without a ClientTypeID has no stored row to match, so it is put
                        ' back at the top of the grid.
                        Dim insertRow As DataRow = gridData.NewRow
                        insertRow.ItemArray = row.ItemArray
                        gridData.Rows.InsertAt(insertRow, 0)
                    End If
                Next

                If failedRowKeys.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, failedRowKeys.ToArray())}", False)
                End If

                ' The error button column stays visible (ReadOnly) only if at least one failed row
                ' was placed on the grid. Example: 3 failed rows with 1 no longer loaded means 2
                ' are shown, so the column is ReadOnly.
                If f.Grid.ErrorData.Rows.Count > failedRowKeys.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If

                f.Grid.IsInsertable = False
                ' Merged failed rows keep the grid dirty, so the screen stays modal until the user
                ' saves again or cancels.
                f.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                f.Grid.IsInsertable = False
                f.Grid.IsDirty = False
            End If
            ' ErrorData is cleared once it has been merged, so a later reload does not merge it
            ' again.
            f.Grid.ErrorData = Nothing
            f.Grid.RefreshGrid(gridData, Nothing)

            f.Grid.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Save the grid
        ''' </summary>
        Public Function Grid_Save() As Boolean
            Dim f As Fields = _cfg.Fields

            ' A clean grid is not saved again, and the last IsSuccess result is returned.
            If Not f.Grid.IsDirty Then
                Return f.Grid.IsSuccess
            End If

            ' Counts start from zero so ErrorCount and SuccessCount cover only this save.
            f.Grid.ResetCounts()

            ' Client types are not deleted here: only changed rows are saved.
            For Each changedRow As DataRow In From cr In f.Grid.Data Where cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select cr
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.ClientType.Save(changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID), changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME), changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.DEPARTMENTCODE), changedRow.Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.MARGINFLOORPERCENT), changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.NOMINALCODE), changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.PARENTCLIENTTYPEID), changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.PROMOTIONTEXT), changedRow.Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.MARGININCLDELIVERYFLOORPERCENT))
                If Not result.Success Then
                    ' The failure is logged only when it is not a validation failure. Either way,
                    ' the error text and flag are stored on the row.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientType\ClientType.List\DataBinder.vb", "Grid_Save")
                    End If
                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    ' On the first failure, ErrorData is created with the grid table's columns but
                    ' no rows. Each failed row is then copied in for Refresh_Grid to restore.
                    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                    f.Grid.ErrorData.ImportRow(changedRow)
                    f.Grid.ErrorCount += 1
                Else
                    f.Grid.SuccessCount += 1
                End If
            Next

            Return f.Grid.IsSuccess
        End Function

    End Class

End Namespace
