' Loads the supplier invoice list into the grid from the filter-panel values and prepares those
' filter controls. Refresh_Grid queries with the current filters, adds helper columns, and folds
' any rows held in the grid's ErrorData back into the fresh table by SupplierID.
' RefreshMainFilters fills the currency list, sets default dates on first use, and shows the
' supplier name. It then shows the filter button only when Filters_IsValid passes. Every method
' reaches the controls through the Configuration passed to the constructor.
Option Explicit On

Imports System.Data
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SupplierInvoice.List
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Property IsDirty As Boolean = False

        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' Query arguments in order: date range, search text, currency, Nothing, then
                ' supplier ID. The result is kept on Grid_DATA.CacheItem rather than in a local.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.SupplierInvoice.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .DBSearchTextFilterTextBox.Value, .CurrencyIDFilterComboBox.SelectedValue, Nothing, .SupplierID)
                ' A failed query throws before the grid is touched, so the previous rows stay on
                ' screen.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Write

                Dim gridData As DataTable = Grid_DATA.CacheItem.Data

                With gridData
                    ' Add support columns
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                End With

                ' Each error row is merged by SupplierID. A matching fetched row is overwritten,
                ' an unmatched one is reported, and a row without an ID is inserted as new.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim lErrorGridRows As New List(Of String)
                    For Each row As DataRow In .Grid.ErrorData.Rows
                        Dim _supplierID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName)
                        If _supplierID IsNot Nothing Then
                            ' This is a linear scan per error row. Integer? = Integer? yields
                            ' Nothing when either side is null, and Where treats that as false, so
                            ' fetched rows with a null SupplierID never match.
                            Dim selectSingleRow = (From selectrow In gridData.Rows.Cast(Of Object)().Select(Function(dRow) CType(dRow, DataRow)) Where selectrow.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName) = _supplierID Select selectrow)
                            If Not selectSingleRow.Any Then
                                Dim _errortext As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each entry reads "SupplierID: 42" on one line, then the error
                                ' text from its first "*" onward.
                                lErrorGridRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SupplierID.ColumnName, _supplierID, vbCrLf, If(_errortext.Substring(_errortext.IndexOf("*")) + vbCrLf, "")))
                            Else
                                Dim currentRow As DataRow = selectSingleRow(0)
                                Dim currentRowIndex As Integer = gridData.Rows.IndexOf(currentRow)
                                ' ItemArray copies values by position, including the helper
                                ' columns, so ErrorData has to share gridData's column order.
                                gridData.Rows(currentRowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim currentRow As DataRow = gridData.NewRow()
                            currentRow.ItemArray = row.ItemArray
                            ' New, unsaved rows go to the top of the grid.
                            gridData.Rows.InsertAt(currentRow, 0)
                        End If
                    Next

                    ' All unmatched rows are reported in one message rather than one box per row.
                    If lErrorGridRows.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, lErrorGridRows.ToArray)), False)
                    End If

                    ' The error button shows only if at least one error row reached the grid. For
                    ' example, with 3 error rows and 1 unmatched, 3 > 1 gives Read; with all 3
                    ' unmatched, it gives Hide. Rows without an ID count as reaching the grid.
                    If .Grid.ErrorData.Rows.Count > lErrorGridRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
                    End If

                    ' Merged rows carry values that differ from the database, so the grid is
                    ' marked dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
                    .Grid.IsDirty = False
                End If

                ' Clearing ErrorData stops the next refresh from merging the same rows again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(gridData, Nothing)

                ' Applied last so that both the Write setting and the error-button change take
                ' effect.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events are suppressed so setting filter values does not fire change handlers.
                ' The Finally block restores them even if a data call throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Before initialisation, every filter starts blank. Later calls keep whatever the
                ' user entered.
                If Not _cfg.IsInitialised Then
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .SupplierID = Nothing
                    .CurrencyIDFilterComboBox.SelectedValue = Nothing
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                End If

                With .CurrencyIDFilterComboBox
                    ' The currency list is fetched again on every call.
                    FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing)
                    If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM, False, False)
                    .Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)
                End With

                With .DateFromFilterDatePicker
                    ' The start date defaults to 30 days before SysDate, so SysDate 31 March gives
                    ' 1 March. This is skipped when the screen was opened with spawn call values.
                    ' If SysDate is Nothing, the ?. operator gives Nothing.
                    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .Value = RENNONOR.SysDate?.AddDays(-30)
                End With

                With .DateToFilterDatePicker
                    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .Value = RENNONOR.SysDate
                End With

                SupplierIDFilterSelector_SetDisplayValue()
                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' This runs after events are restored. The button is hidden when a date is out of
                ' range.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
                End If
            End With
        End Sub

        ''' <summary>
        ''' An empty date passes. A date fails only when it lies outside its own picker's
        ''' MinValue–MaxValue range.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
            End With

            Return True
        End Function

        Public Sub SupplierIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .SupplierID IsNot Nothing Then
                    ' Looks up the supplier by ID only to show its name in the selector. The ID
                    ' itself stays in Fields.SupplierID.
                    Dim searchResult = CType(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID), CacheItem)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim _dTable As DataTable = searchResult.Data
                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(_dTable) Then
                        ' Uses the first returned row. An empty result leaves the selector blank.
                        .SupplierIDFilterSelector.Value = _dTable.Rows(0).Field(Of String)(Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString()
                    Else
                        .SupplierIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

    End Class
End Namespace
