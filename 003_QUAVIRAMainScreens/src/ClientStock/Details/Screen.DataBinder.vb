' Loads and binds data for a client-stock details screen that is driven by a sales order line ID
' taken from the spawn parameters. RefreshControls resets the cached field values on first
' initialisation, then loads the sales order line through LoadScreenData and copies its client ID
' and subtitle into the shared _cfg.Fields. Refresh_Grid uses those cached values and the location
' filter to fetch bonded stock sale details. It also merges any error rows held in Grid.ErrorData
' into that table before display. RefreshMainFilters fills the location filter combo box, and all
' these methods read and write state held on the Configuration object.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Events
Imports CloudStreet.WinForms.Forms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Structures
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures


Namespace ClientStock.Details
Partial Public Class DataBinder


    ''' <summary>
    ''' Cleared by the constructor and at the end of each RefreshControls that completes without an
    ''' early exit.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    ''' <summary>
    ''' Shared configuration whose Fields holds both the screen's control references and its cached
    ''' values; every method here works through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration : IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the sales order line and throws ScreenDataException if the fetch failed or did not
    ''' return exactly one row; with no ID, the cache item is cleared so later reads see Nothing.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            If .SalesOrderLineID.HasValue Then
                Dim orderLineItem As CacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False)
                If Not orderLineItem.Success Then Throw New ScreenDataException(orderLineItem, False, False)
                If Not orderLineItem.IsSingleRow Then Throw New ScreenDataException(orderLineItem, True, False)
                SCREENDATA.CacheItem = orderLineItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

#Region "REFRESH CONTROLS"

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while fields are rewritten; the Finally restores the flag
            ' even if LoadScreenData throws.
            WFSV.IsSuppressEvents = True
            Try

            ' CACHE VITAL SCREEN-LEVEL / FIELD-LEVEL CONTROLS (VALUES THAT REFRESHDISPLAY MAY UPDATE)
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .SalesOrderLineID = Nothing
                .SubtitleText = Nothing
                ' The cached values are cleared before the ID is taken from the spawn parameters,
                ' so a first load starts only from what the screen was spawned with; once
                ' initialised, the existing SalesOrderLineID is reused.
                .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
            End If

            LoadScreenData()

            ' WHEN THE SCREEN IS BEING INITIALISED WITH ABORTANDCLOSE, WE WANT TO GO NO FURTHER.
            If _cfg.IsAbortAndClose Then
                ' The Finally also runs on this Exit Sub, and IsDirty is left unchanged on this
                ' path.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Both values come from the single row LoadScreenData required; without an ID,
            ' ClientID and SubtitleText keep their prior values, which are Nothing on a first
            ' load.
            If .SalesOrderLineID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.CLIENTID, True)
            If .SalesOrderLineID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.SUBTITLETEXT, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try
            IsDirty = False

        End With

    End Sub

#End Region

#Region "OTHER CONTROL / VIEW METHODS"

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Fetches rows using the ClientID set by RefreshControls, the selected location and
    ''' SalesOrderLineID, adds five tracking columns, then overlays any pending error rows before
    ''' handing the table to the grid.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields

            If .SalesOrderLineID.HasValue Then
                
                Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedStockSaleDetails.Get(.ClientID, .LocationIDFilterComboBox.SelectedValue, .SalesOrderLineID)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Authorise
                'Add Column
                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                ' Defaults make every fetched row start valid, not deleted, unchanged and
                ' error-free; the ItemArray copies below assign values by column position against
                ' this column layout.
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' HANDLE DATA-VALIDATION-RESULTS WHERE ERRORDATA WAS RETURNED BY THE BUSINESS LAYER
                If .Grid.ErrorData IsNot Nothing Then
                    ' Collects descriptions of error rows whose MovementID no longer appears in
                    ' the freshly fetched data.
                    Dim rowsNoLongerExistingOffScreen As New List(Of String)

                    For Each rowToInsertWithError As DataRow In .Grid.ErrorData.Rows

                        Dim movementIdDesired As Integer? = rowToInsertWithError.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName)
                        If movementIdDesired.HasValue Then
                            ' A DBNull MovementID reads as Nothing, the comparison yields Nothing,
                            ' and GetValueOrDefault turns that into False, so such rows never
                            ' match.
                            Dim alreadyExistingRowsToOverWrite As IEnumerable(Of DataRow) = gridData.Rows.Cast(Of Object).Select(Function(row As Object) CType(row, DataRow)).Where(Function(row As DataRow) (row.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName) = movementIdDesired).GetValueOrDefault()).[Select](Function(row As DataRow) row)   ' Specifying row rather than CType(Of DataRow) was complaining of invalid casting of DBNull to type DataRow.

                            If alreadyExistingRowsToOverWrite.Any = False Then ' ROW NO LONGER EXISTS - NOTIFY USER AS MESSAGE. 
                                Dim errortext As String = rowToInsertWithError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                rowsNoLongerExistingOffScreen.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.MovementID.ColumnName, movementIdDesired, vbCrLf, If((errortext.Substring(errortext.IndexOf("*"))) & vbCrLf, "")))
                            Else ' OVERWRITE AN EXISTING ROW WITH THE ERROR INFO
                                ' Only the first matching row is overwritten, its values replaced
                                ' by position with the error row's.
                                gridData.Rows(gridData.Rows.IndexOf(alreadyExistingRowsToOverWrite(0))).ItemArray = rowToInsertWithError.ItemArray
                            End If
                        Else ' NEW ROW - INSERT IT AT THE TOP OF THE GRID WITH THE ERROR INFO
                            Dim newRow As DataRow = gridData.NewRow()
                            newRow.ItemArray = rowToInsertWithError.ItemArray
                            ' Each row without a MovementID goes to index 0, so error rows A then
                            ' B end up displayed as B, A.
                            gridData.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If rowsNoLongerExistingOffScreen.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsNoLongerExistingOffScreen.ToArray)}")
                    End If

                    ' For example, 3 error rows with 1 not found gives 3 > 1 and the error-button
                    ' column is allowed; 2 error rows with both not found leaves it Denied.
                    If .Grid.ErrorData.Rows.Count > rowsNoLongerExistingOffScreen.Count Then ' IRRELEVANT OF ALL ROWS. JUST WHETHER THERE ARE MORE ROWS WITH ERRORS THAN THAT WHICH COULD NOT BE INSERTED INTO THE GRID.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Modify
                    Else : Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    End If
                    ' The grid is dirty whenever error data was merged, and clean otherwise.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    .Grid.IsDirty = False
                End If

                ' Clearing ErrorData after the merge means the next refresh shows only freshly
                ' fetched rows unless new errors are set.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(gridData, Nothing)
                .Grid.ControlPermissions.DesignPermissionType = PermissionType.Authorise
            Else
                ' IRRELEVANT FOR NON-EXISTANT PARENT RECORDS
                .Grid.ControlPermissions.DesignPermissionType = PermissionType.Denied
            End If

            ' Applied in both branches so the Authorise or Denied setting takes effect.
            .Grid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    ''' <summary>
    ''' Clears the location selection only before first initialisation, reloads the location list,
    ''' then sets the filter button from Filters_IsValid.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' CACHE RELATED VALUES 
            If Not _cfg.IsInitialised Then .LocationIDFilterComboBox.SelectedValue = Nothing

            ' REFRESH SPECIFIC FILTERS 
            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Checked after events are re-enabled, outside the Try, so a failed location load
            ' skips it.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else : .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
            End If

        End With
    End Sub

#End Region

#Region "BUSINESS VALIDATION"

    ''' <summary>
    ''' Returns True without checking any field, so RefreshMainFilters grants Full to the filter
    ''' button every time it reaches this check.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields


            Return True
        End With
    End Function


#End Region

    ''' <summary>
    ''' Returns the SubtitleText cached by RefreshControls; Nothing when the screen has no sales
    ''' order line.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.SubtitleText
    End Function

End Class
End Namespace
