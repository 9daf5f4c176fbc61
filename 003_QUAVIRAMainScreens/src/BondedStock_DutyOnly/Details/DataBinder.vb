Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BondedStock_DutyOnly.Details

    ''' <summary>
    ''' Loads the purchase order line header into SCREENDATA and the duty rows into Grid_DATA,
    ''' putting back any rows that failed validation.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            Me.IsDirty = False
            Me._cfg = configuration
            Me.IsDirty = False
        End Sub


        Private Sub LoadScreenData()

            ' This routine needs to load all 'screen instance data' into the cache which
            ' is peculer to this object, e.g. the 'fetch by ID' single object data used to
            ' populate at least the header area of this form.
            ' Do not load data for specific dependent controls here, e.g. grids or dropdowns,
            ' where there are filtering properties used to populate then - i.e. a grid of
            ' 'customer sales' values needs a 'CustomerID' filter property in order to
            ' populate the data in the cache.

            With Me._cfg.Fields

                If .PurchaseOrderLineID.HasValue Then

                    Dim cacheItem = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)
                    ' A failed fetch, or one that does not return exactly one row, is thrown as a
                    ' screen data error. Refresh turns this into abort and close.
                    If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem)
                    If cacheItem.IsSingleRow = False Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem

                Else

                    ' There is no main record id on the business object so we need to
                    ' set the screen data caches accordingly
                    SCREENDATA.CacheItem = Nothing

                End If

            End With


        End Sub

        Public Sub RefreshControls()

            With Me._cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                ' Load the latest data into the item data caches ...
                If Me._cfg.IsInitialised = False Then
                    .BondedStockSubtitleText = Nothing
                    .PurchaseOrderLineID = Nothing
                    .PurchaseOrderLineID = Me._cfg.SpawnParameters.PurchaseOrderLineID
                End If

                Me.LoadScreenData()
                ' Events are re-enabled before leaving, so an aborting screen is not left with
                ' events suppressed.
                If Me._cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Refresh normal data elements from the related cache data ...
                If .PurchaseOrderLineID.HasValue Then
                    ' Updated only when a line id exists. Without one, the subtitle keeps its
                    ' value, which is Nothing on first load.
                    .BondedStockSubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.BONDEDSTOCKSUBTITLETEXT, True)
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                Me.IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

            ' This routine should contain any settings that need to be done to the
            ' controls each time the screen 'ShowScreen' is called.

        End Sub

        Public Sub Refresh_Grid()

            With Me._cfg.Fields

                ' Without a line id the grid is made unavailable and nothing is fetched. The grid
                ' dirty flag and error data are left as they are.
                If .PurchaseOrderLineID Is Nothing Then
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Unavailable
                    .Grid.ControlPermissions.ApplyPermissionType()
                    Exit Sub
                End If

                ' Load the current data into the future grid DATA cache for pre-population ...
                Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.Get(.PurchaseOrderLineID)
                If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem)
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Available

                Dim gridData = Grid_DATA.CacheItem.Data

                ' Add the special parameter columns to the grid DATA ...
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Get any existing error rows available for the grid ...
                If .Grid.ErrorData IsNot Nothing Then

                    ' Put any related errored rows back into the grid's regular data display ...
                    '
                    ' First find a list of related grid data rows that match the errored rows by
                    ' comparing the related PurchaseOrderLineID values.  Update matching rows
                    ' and list any that did not match.
                    '
                    Dim errorRows As New Generic.List(Of String)
                    ' Each error row is matched to a fetched row by PurchaseOrderLineID. Only the
                    ' first match is replaced.
                    For Each ErrorRow As DataRow In .Grid.ErrorData.Rows

                        Dim errorLineID = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName)
                        If errorLineID Is Nothing = False Then

                            Dim matchingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) = errorLineID
                            If matchingRows.Any = False Then
                                Dim errText = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The entry is the line id plus the error text from its first "*"
                                ' onward, e.g. "PurchaseOrderLineID: 42" followed by that text.
                                errorRows.Add($"{Fields.Grid_Columns.PurchaseOrderLineID.ColumnName}: {errorLineID}{vbNewLine}{If(errText.Substring(errText.IndexOf("*")) & vbNewLine, "")}")
                            Else
                                ' Overwrites the fetched values with the errored row, so its
                                ' unsaved values and error flags show again.
                                gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = ErrorRow.ItemArray
                            End If

                        Else

                            ' We should never get here, but this will handle any wayward negative ID errors if they do 
                            ' exist, and should be visible during debugging, if not in a live environment
                            Dim newRow = gridData.NewRow()
                            newRow.ItemArray = ErrorRow.ItemArray
                            gridData.Rows.InsertAt(newRow, 0)

                        End If

                    Next

                    ' A single message lists every error row whose grid row no longer exists.
                    If errorRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRows.ToArray())}")
                    End If

                    ' The error button shows whenever at least one error row landed on the grid.
                    ' E.g. 3 error rows with 3 unmatched leaves it unavailable, but 3 with 2
                    ' unmatched shows it.
                    If .Grid.ErrorData.Rows.Count > errorRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Unavailable
                    End If

                    ' Marked dirty so RefreshGrids_MainTab does not skip the next reload.
                    .Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Unavailable
                    .Grid.IsDirty = False
                End If

                ' Refresh the grid data ...
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(gridData)
                .Grid.ControlPermissions.DesignPermissionType = PermissionType.Available

            End With

            ' Applied after the runtime and design types are both set, so the no-line-id path and
            ' this path each apply permissions exactly once.
            Me._cfg.Fields.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Function GetScreenSubTitle() As String
            Return Me._cfg.Fields.BondedStockSubtitleText
        End Function

    End Class
End Namespace
