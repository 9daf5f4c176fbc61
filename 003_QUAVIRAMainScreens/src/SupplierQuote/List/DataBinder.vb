' Loads supplier quote rows for the list grid using the current filter values and prepares the
' filter panel. Refresh_Grid fetches fresh data, adds the in-memory status columns and puts back
' any error rows the grid held before the reload. RefreshMainFilters sets default filter values on
' the first load, fills the stock type combo and shows the selected supplier's name through
' SupplierIDFilterSelector_SetDisplayValue. Both methods read and write the shared Fields and
' cache objects, and they throw ScreenDataException when a data call fails.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace SupplierQuote.List
Partial Public Class DataBinder
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#Region " Main Functions "
    Public Sub Refresh_Grid()

        With _cfg.Fields
            ' The active flag, stock type and supplier ID are passed as filters, and empty
            ' arguments leave the other parameters at their defaults.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.SupplierQuote.[Get](, .IsActiveFilterCheckBox.IsChecked, .StockTypeIDFilterComboBox.SelectedValue, .SupplierID, )

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Allow

            Dim gridData As DataTable = Grid_DATA.CacheItem.Data

            ' Setup Non-IO columns
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' These columns must be added before error rows are merged, so that their ItemArray
            ' lines up with the layout of the fresh table.
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'If we have errors then put them back into the grid
            If Not .Grid.ErrorData Is Nothing Then
                Dim RowNotFoundRowIDs As New List(Of String)

                For Each rowError As DataRow In .Grid.ErrorData.Rows
                    ' Reading as Integer? turns a DBNull ID into Nothing, which marks a row that
                    ' has never been saved.
                    Dim SupplierQuoteErrorID As Integer? = rowError.Field(Of Integer?)(Fields.Grid_Columns.SupplierQuoteID.ColumnName)

                    If SupplierQuoteErrorID.HasValue Then
                        'look for existing row in the new data coming from DB
                        Dim matches = From row As DataRow In gridData.Rows
                                      Where row.Field(Of Integer?)(Fields.Grid_Columns.SupplierQuoteID.ColumnName) = SupplierQuoteErrorID
                                      Select row

                        'if we find a matching row then update it with the error row else give a message to the user.
                        If Not matches.Any() Then
                            Dim ErrorText As String = rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                            RowNotFoundRowIDs.Add(System.String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SupplierQuoteID.ColumnName, SupplierQuoteErrorID, vbCrLf, If(ErrorText.Substring(ErrorText.IndexOf("*")) & vbCrLf, "")))
                        Else
                            ' The fresh database row is overwritten with the error row's values,
                            ' so the user's pending edits and error flags survive the reload.
                            gridData.Rows(gridData.Rows.IndexOf(matches(0))).ItemArray = rowError.ItemArray
                        End If
                    Else
                        ' Rows without an ID cannot be matched to database rows, so they are added
                        ' at the top of the grid.
                        Dim newRow = gridData.NewRow()
                        newRow.ItemArray = rowError.ItemArray
                        gridData.Rows.InsertAt(newRow, 0)
                    End If
                Next

                If RowNotFoundRowIDs.Count > 0 Then
                    ' Lists each error that could not be shown, so the user learns which saved
                    ' rows changed or vanished since the failed save.
                    MessageBoxHelper.ShowOK(System.String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, System.String.Join(vbCrLf, RowNotFoundRowIDs.ToArray())), False)
                End If

                ' Example: with 3 error rows of which 1 was unmatched, 3 > 1 gives OkOnly, so the
                ' error button works. With 2 error rows and both unmatched, the button becomes
                ' ReadOnly.
                If .Grid.ErrorData.Rows.Count > RowNotFoundRowIDs.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.OkOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                End If

                ' The grid stays dirty while restored error rows still hold unsaved changes.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                .Grid.IsDirty = False
            End If

            ' Clearing the error data stops the next refresh from applying the same errors again.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(gridData)
            .Grid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

#Region "Filters"
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Suppression is turned on while filter values are set in code, and the Finally block
            ' turns it off again even if a data load throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Filters are reset only on the first load, so a later refresh keeps the user's
            ' choices.
            If Not _cfg.IsInitialised Then
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .IsActiveFilterCheckBox.IsChecked = False
            End If

            FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, , False, True)
            If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM)
            .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, StockType.Fields.STOCKTYPEID, StockType.Fields.STOCKTYPENAME)

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsActiveFilterCheckBox.IsChecked = True
            End If

            SupplierIDFilterSelector_SetDisplayValue()

            Finally
            WFSV.IsSuppressEvents = False
            End Try
            ' Filters_IsValid returns True as shown, so the filter button is set to Enabled.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If
        End With
    End Sub

    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            Return True
        End With

    End Function

#Region " Suppplier "
    Public Sub SupplierIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            ' Looks up the supplier by ID to get the name to display. A missing ID or an empty
            ' search result clears the selector.
            If .SupplierID.HasValue Then
                Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(, , .SupplierID)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim searchData = searchResult.Data


                If GeneralHelpers.IsNotEmpty(searchData) Then
                    ' Only the first matching row's name is used.
                    .SupplierIDFilterSelector.Value = searchData.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
                Else
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            Else
                .SupplierIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub

#End Region

#End Region

#End Region


End Class
End Namespace
