' Loads two supplier price import grids, one for valid rows and one for invalid rows, from the
' data layer and merges any pending error rows back into them before display. Each refresh method
' stores the fetch in its grid's cache item and throws ScreenDataException if the fetch failed. It
' then appends five status columns and overlays the grid's ErrorData onto the fetched table. Last,
' it clears ErrorData, refreshes the grid and applies permissions. RefreshControls is separate: it
' clears the row counts until the configuration is initialised and resets IsDirty.
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace SupplierPriceImport.Details
Public Class DataBinder

    ''' <summary>
    ''' Source of every control written here through its Fields object; assigned once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Reset to False at the end of RefreshControls; each grid keeps its own separate IsDirty flag,
    ''' which the refresh methods set.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Event suppression is switched on around the field writes and switched off again
            ' before IsDirty is reset, so clearing the counts does not fire change handlers.
            WFSV.IsSuppressEvents = True

            ' Counts are cleared only before initialisation; once the configuration is
            ' initialised, existing counts are left untouched.
            If Not _cfg.IsInitialised Then
                .INVALIDROWSCOUNT = Nothing
                .VALIDROWSCOUNT = Nothing
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub
    ''' <summary>
    ''' Empty body; calling it changes nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Result is a grid showing fresh data with error rows overlaid, the error button shown or
    ''' hidden, and the grid's dirty flag set according to whether errors were merged.
    ''' </summary>
    Public Sub Refresh_SupplierPrice_ValidImportGrid()
        Dim data As System.Data.DataTable

        With _cfg.Fields
            ' The fetch result is kept in the shared cache item, so it stays reachable after this
            ' method returns, even when the fetch fails.
            SupplierPrice_ValidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.SupplierPrice_ValidImport.Get()
            If Not SupplierPrice_ValidImportGrid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(SupplierPrice_ValidImportGrid_DATA.CacheItem, False)
            Else
                ' Only the runtime permission is set here; it takes effect together with the error
                ' button's design permission when ApplyPermissionType runs after RefreshGrid.
                .SupplierPrice_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Unrestricted
                data = SupplierPrice_ValidImportGrid_DATA.CacheItem.Data

                ' Added after the fetch with defaults, so each fetched row starts valid, not
                ' deleted, unchanged, error-free and with empty error text. The ItemArray copies
                ' below rely on ErrorData having this same column order.
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                If .SupplierPrice_ValidImportGrid.ErrorData IsNot Nothing Then
                    Dim failedToUpdate As New List(Of String), rowID As Integer?
                    For Each row As System.Data.DataRow In .SupplierPrice_ValidImportGrid.ErrorData.Rows
                        ' A null ID sends the row to the insert branch; a non-null ID must be
                        ' found in the fresh data.
                        rowID = row.Field(Of System.Nullable(Of Integer))(Fields.SupplierPrice_ValidImportGrid_Columns.SupplierPriceID.ColumnName)
                        If rowID.HasValue Then
                            ' Nullable equality yields Nothing for fetched rows with a null ID, so
                            ' those rows never match.
                            Dim matchedRows = (From row2 As System.Data.DataRow In data.Rows
                                                Where row2.Field(Of System.Nullable(Of Integer))(Fields.SupplierPrice_ValidImportGrid_Columns.SupplierPriceID.ColumnName) = rowID
                                                Select row2)
                            ' The ID no longer exists in the fresh data. Only the error text from
                            ' its first "*" onward is kept. Example: ID 42 with text "Save failed
                            ' * Price missing" becomes the ID column name, ": 42", a line break,
                            ' then "* Price missing".
                            If Not matchedRows.Any Then
                                Dim itemErrorTextValue = row.Field(Of String)(Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                failedToUpdate.Add(String.Format("{0}: {1}{2}{3}", Fields.SupplierPrice_ValidImportGrid_Columns.SupplierPriceID.ColumnName, rowID, vbCrLf, itemErrorTextValue.Substring(itemErrorTextValue.IndexOf("*")) + vbCrLf))
                            Else
                                ' Overwrites the first matching row's values in place, so the row
                                ' keeps its grid position and carries the error flag and text from
                                ' ErrorData.
                                data.Rows(data.Rows.IndexOf(matchedRows(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            ' Error rows without an ID are inserted at index 0, so they appear
                            ' above all fetched rows.
                            Dim newRow = data.NewRow
                            newRow.ItemArray = row.ItemArray
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    ' One message lists every unmatched row, with entries separated by line
                    ' breaks; matched and inserted rows are not mentioned.
                    If failedToUpdate.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                        vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, failedToUpdate.ToArray)), False)

                    ' The button stays visible if at least one error row was placed on the grid.
                    ' Example: 3 error rows with 1 unmatched gives 3 > 1, so the button is
                    ' ReadOnly; with all 3 unmatched it is Hidden.
                    If .SupplierPrice_ValidImportGrid.ErrorData.Rows.Count > failedToUpdate.Count Then
                        Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' Set whenever ErrorData was present, even if none of its rows could be
                    ' placed.
                    .SupplierPrice_ValidImportGrid.IsDirty = True
                Else
                    Fields.SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    .SupplierPrice_ValidImportGrid.IsDirty = False
                End If
                ' Cleared so the next refresh shows plain fetched data unless new error rows are
                ' supplied first.
                .SupplierPrice_ValidImportGrid.ErrorData = Nothing

                ' The grid is refreshed before permissions are applied, so the column permissions
                ' chosen above act on the newly bound data.
                .SupplierPrice_ValidImportGrid.RefreshGrid(data)
                .SupplierPrice_ValidImportGrid.ControlPermissions.ApplyPermissionType()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same steps as the valid grid, but using the invalid grid's fields, columns and cache item; a
    ''' change to either merge rule has to be repeated in both methods to keep the grids consistent.
    ''' </summary>
    Public Sub Refresh_SupplierPrice_InvalidImportGrid()
        Dim data As System.Data.DataTable

        With _cfg.Fields
            SupplierPrice_InvalidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.SupplierPrice_InvalidImport.Get()
            If Not SupplierPrice_InvalidImportGrid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(SupplierPrice_InvalidImportGrid_DATA.CacheItem, False)
            Else
                .SupplierPrice_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Unrestricted
                data = SupplierPrice_InvalidImportGrid_DATA.CacheItem.Data

                ' Same five status columns and defaults as the valid grid, needed for the
                ' ItemArray copies from ErrorData.
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                If .SupplierPrice_InvalidImportGrid.ErrorData IsNot Nothing Then
                    Dim failedToUpdate As New List(Of String), rowID As Integer?
                    For Each row As System.Data.DataRow In .SupplierPrice_InvalidImportGrid.ErrorData.Rows
                        rowID = row.Field(Of System.Nullable(Of Integer))(Fields.SupplierPrice_InvalidImportGrid_Columns.SupplierPriceID.ColumnName)
                        ' Rows with an ID replace their fetched match or are reported; rows
                        ' without one are inserted at the top.
                        If rowID.HasValue Then
                            Dim matchedRows = (From row2 As System.Data.DataRow In data.Rows
                                                Where row2.Field(Of System.Nullable(Of Integer))(Fields.SupplierPrice_InvalidImportGrid_Columns.SupplierPriceID.ColumnName) = rowID
                                                Select row2)
                            If Not matchedRows.Any Then
                                Dim itemErrorTextValue = row.Field(Of String)(Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Throws before the message is shown if the error text is null or
                                ' contains no "*", because IndexOf returns -1 and Substring
                                ' rejects it.
                                failedToUpdate.Add(String.Format("{0}: {1}{2}{3}", Fields.SupplierPrice_InvalidImportGrid_Columns.SupplierPriceID.ColumnName, rowID, vbCrLf, itemErrorTextValue.Substring(itemErrorTextValue.IndexOf("*")) + vbCrLf))
                            Else
                                data.Rows(data.Rows.IndexOf(matchedRows(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim newRow = data.NewRow
                            newRow.ItemArray = row.ItemArray
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If failedToUpdate.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                        vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, failedToUpdate.ToArray)), False)

                    ' Example: 2 error rows with 0 unmatched gives 2 > 0, so the error button is
                    ' ReadOnly.
                    If .SupplierPrice_InvalidImportGrid.ErrorData.Rows.Count > failedToUpdate.Count Then
                        Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    .SupplierPrice_InvalidImportGrid.IsDirty = True
                Else
                    Fields.SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    .SupplierPrice_InvalidImportGrid.IsDirty = False
                End If
                ' Cleared on both branches, so the overlay is applied once per set of error rows.
                .SupplierPrice_InvalidImportGrid.ErrorData = Nothing

                .SupplierPrice_InvalidImportGrid.RefreshGrid(data)
                .SupplierPrice_InvalidImportGrid.ControlPermissions.ApplyPermissionType()
            End If
        End With
    End Sub

End Class
End Namespace
