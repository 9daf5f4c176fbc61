' Loads the event-log grid. It fetches the rows from the data layer, adds row-state columns,
' merges any pending error rows held by the grid back into the fresh data, then rebinds the grid
' and applies permissions. BusinessLogic's grid refresh calls it, and a failed fetch throws
' ScreenDataException, which Configuration turns into abort and close. The grid's ErrorData is
' consumed once per load and then cleared, and the grid's IsDirty flag records whether errors were
' merged.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceExport.Details
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ' REFRESH DATA
        '-----------------------------------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------------------------

        Public Sub Refresh_EventLog_WooCommerceGrid()
            With _cfg.Fields
                ' The fetched cache item is stored on EventLog_WooCommerceGrid_DATA, which
                ' ShowScreen clears before the first load.
                EventLog_WooCommerceGrid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_WooCommerce.Get()

                ' On failure the throw leaves the failed cache item in place and the grid is not
                ' rebound.
                If Not EventLog_WooCommerceGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(EventLog_WooCommerceGrid_DATA.CacheItem, False, False)

                .EventLog_WooCommerceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                ' The columns are added to the fetched table itself, so every row gets default
                ' state values: valid, not deleted, unchanged, no error and empty error text.
                Dim gridData As DataTable = EventLog_WooCommerceGrid_DATA.CacheItem.Data
                With gridData
                    'Add row validation columns
                    .Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                End With

                'Get the new values (replace EventLogtext with error info)
                If Not .EventLog_WooCommerceGrid.ErrorData Is Nothing Then
                    Dim missingRows As New List(Of String)
                    For Each row As DataRow In .EventLog_WooCommerceGrid.ErrorData.Rows
                        ' Error rows with an EventLogID are matched to existing records; rows
                        ' without one are treated as new rows.
                        Dim eventLogID As Nullable(Of Integer) = row.Field(Of Nullable(Of Integer))(Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName)
                        If eventLogID.HasValue Then
                            ' Each error row is matched to the fresh row with the same EventLogID.
                            ' The query is lazy, so it runs once for Any and again for rows(0).
                            Dim rows = gridData.Rows.Cast(Of DataRow)().Where(Function(r As DataRow) r.Field(Of Nullable(Of Integer))(Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName) = eventLogID.Value).Select(Function(r) r)
                            If Not rows.Any Then
                                ' The message keeps the error text from its first asterisk onward,
                                ' so "Save failed * Name required" becomes "* Name required",
                                ' prefixed by the ID column's name and the ID.
                                Dim errorText As String = row.Field(Of String)(Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                missingRows.Add(String.Format("{0}: {1}{2}{3}", _
                                    Fields.EventLog_WooCommerceGrid_Columns.EventLogID.ColumnName, eventLogID, vbNewLine, errorText.Substring(errorText.IndexOf("*")) & vbNewLine))
                            Else
                                ' ItemArray copies values by position, so the error row's columns
                                ' must line up with the fetched table, including the five added
                                ' state columns.
                                gridData.Rows(gridData.Rows.IndexOf(rows(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim r As DataRow
                            r = gridData.NewRow()
                            r.ItemArray = row.ItemArray
                            ' New rows with no EventLogID are inserted at the top of the grid.
                            gridData.Rows.InsertAt(r, 0)
                        End If
                    Next
                    If missingRows.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.CrLf & ControlChars.CrLf, ControlChars.CrLf & ControlChars.CrLf, String.Join(ControlChars.CrLf, missingRows.ToArray())), False)
                    ' The error button is shown only if at least one error reached the grid. For
                    ' example, 3 error rows with 1 missing gives 3 > 1 and shows it, while 2 with
                    ' 2 missing hides it.
                    If .EventLog_WooCommerceGrid.ErrorData.Rows.Count > missingRows.Count Then
                        Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DataEditableOnly
                    Else
                        Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' Setting IsDirty to True stops BusinessLogic's next refresh from taking its
                    ' early exit.
                    .EventLog_WooCommerceGrid.IsDirty = True
                Else
                    Fields.EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    .EventLog_WooCommerceGrid.IsDirty = False
                End If
                ' Cleared before binding, so the same errors are merged only once.
                .EventLog_WooCommerceGrid.ErrorData = Nothing
                .EventLog_WooCommerceGrid.RefreshGrid(gridData, Nothing)

                ' Apply all possible permissions to the controls classes within the GROUP
                .EventLog_WooCommerceGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
		
    End Class
End Namespace
