' Loads and binds data for a purchase-order delivery check-in list screen. Refresh_Grid reads the
' current filter values and fetches purchase order rows and their line rows for a parent/child
' grid. It overlays any rows that failed earlier onto the fresh data and sets grid and
' error-button permissions. RefreshMainFilters clears and seeds those filters on first load, with
' WFSV.IsSuppressEvents set, and binds the location list. It then enables the Filter button from
' Filters_IsValid. The remaining methods seed the report tab's filter, resolve the supplier
' display name and build the tab report; every method works through the same _cfg.Fields.
Imports System.Data.SqlClient
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls

Namespace PurchaseOrder_DeliveryCheckIn.List
    Public Class DataBinder

        ''' <summary>
        ''' Single source for screen fields, spawn parameters, initialisation flags and abort state;
        ''' every method reads and writes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration; no data is loaded until one of the refresh methods is
        ''' called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            Me._cfg = configuration
        End Sub


        ''' <summary>
        ''' Fetches header rows, then line rows, using the same filter values, so parent and child
        ''' data match one filter state. A failed fetch throws before the grid is touched.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields
                '------------------
                'Load data to Grid.
                '------------------
                Grid_DATA.CacheItem = DataLayer.PurchaseOrder_DeliveryCheckInList.Get(.DeliveryFromDateFilterDatePicker.Value,
                                                                            .DeliveryToDateFilterDatePicker.Value,
                                                                            .DeliveryLocationIDFilterComboBox.SelectedValue,
                                                                            .PurchaseOrderNoFilterTextBox.Value,
                                                                            .SupplierID)
                ' Throwing here stops the refresh before the child fetch, so the grid keeps its
                ' previous contents.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                ' Set before RefreshGrid, so that ApplyPermissionType at the end applies the
                ' editable state to the newly bound rows.
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

                Dim gridData As DataTable = Grid_DATA.CacheItem.Data

                '--------------------------
                'Load data to Child Window.
                '--------------------------
                Grid_DATA.ChildCacheItem = DataLayer.PurchaseOrderLine_DeliveryCheckInList.Get(.DeliveryLocationIDFilterComboBox.SelectedValue, Nothing, .PurchaseOrderNoFilterTextBox.Value,
                                                                     .SupplierID, .DeliveryFromDateFilterDatePicker.Value, .DeliveryToDateFilterDatePicker.Value)
                If Not Grid_DATA.ChildCacheItem.Success Then Throw New ScreenDataException(Grid_DATA.ChildCacheItem, False, False)

                Dim childData As DataTable = Grid_DATA.ChildCacheItem.Data


                'Add extra columns for row state (used by returning users of the screen).
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                '--------------------------------------------------
                'Overlay returning dirty data onto refreshed data.
                '--------------------------------------------------
                If .Grid.ErrorData IsNot Nothing Then
                    ' Collects one message per error row whose purchase order is no longer in the
                    ' refreshed results.
                    Dim skippedErrors = New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        ' Rows with no PurchaseOrderID have no server counterpart yet, so they are
                        ' treated as new rows below rather than matched.
                        Dim selectedpurchaseordernumber = errorRow.Field(Of Int32?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)
                        If selectedpurchaseordernumber.HasValue Then
                            ' Matches on PurchaseOrderID. If several refreshed rows share the ID,
                            ' only the first one is overwritten.
                            Dim filteredRows = From row As DataRow In gridData.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName) = selectedpurchaseordernumber Select row
                            If Not filteredRows.Any Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Keeps the error text from the first asterisk onward, so "Row 4
                                ' *Qty required" becomes "*Qty required" followed by a line break,
                                ' which separates entries in the message.
                                errorText = errorText.Substring(errorText.IndexOf("*")) + vbNewLine + ""
                                skippedErrors.Add($"{Fields.Grid_Columns.PurchaseOrderID.ColumnName}: {selectedpurchaseordernumber}{vbNewLine}{errorText}")
                            Else
                                ' Get index of the row where we found our ID and replace its contents with updated values
                                Dim indexOfExistingRow As Integer = gridData.Rows.IndexOf(filteredRows(0))
                                ' Replaces the whole row, state columns included, so the user's
                                ' unsaved values and error flags win over the refreshed server
                                ' values.
                                gridData.Rows(indexOfExistingRow).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = gridData.NewRow
                            newRow.ItemArray = errorRow.ItemArray
                            ' Inserted at position 0, so unsaved new rows appear at the top of the
                            ' grid above the fetched rows.
                            gridData.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    ' One message lists all skipped rows instead of one box per row.
                    If skippedErrors.Count > 0 Then
                        MessageBoxHelper.ShowOK(
                            "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." +
                            $"{vbNewLine}{vbNewLine}" +
                            $"Rows affected:{vbNewLine}{vbNewLine}" +
                            $"{String.Join(vbNewLine, skippedErrors.ToArray)}", False)
                    End If

                    ' The error button is usable (ReadOnly) only if at least one error row landed
                    ' on the grid. For example, 3 error rows with 1 skipped leaves it ReadOnly,
                    ' while 3 rows with 3 skipped disables it.
                    If .Grid.ErrorData.Rows.Count > skippedErrors.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Overlaid rows carry unsaved edits, so the grid is marked dirty even though
                    ' the data was just refreshed.
                    .Grid.IsDirty = True
                Else
                    ' No returning errors, so there is nothing for the error button to show, and
                    ' the grid starts clean.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    .Grid.IsDirty = False
                End If
                ' Cleared after use so a later refresh does not overlay the same error rows again.
                .Grid.ErrorData = Nothing

                ' Binds the merged header data and the child data together; permissions are
                ' applied afterwards so they cover the new rows.
                .Grid.RefreshGrid(gridData, childData)
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' Resets and seeds the filters only while _cfg.IsInitialised is false. The location list
        ''' is rebound on every call.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Setting filter values below would otherwise fire change handlers. The Finally
                ' block restores this flag even when a data fetch throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On first load every filter starts empty, so only spawn values or the location
                ' default below end up set.
                If Not _cfg.IsInitialised Then
                    .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
                    .SupplierID = Nothing
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                    .DeliveryFromDateFilterDatePicker.Value = Nothing
                    .DeliveryToDateFilterDatePicker.Value = Nothing
                End If

                '--------------------------------------------------------
                'Bind the combobox controls for main filter parameters.
                '--------------------------------------------------------
                FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = DataLayer.Location_SimpleList.Get(False, False, False,
                                                                                                 True, False, True,
                                                                                                 False, False)
                ' A failed location fetch throws after the filters were cleared; the Finally still
                ' re-enables events.
                If Not FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM, False, False)
                ' Binds LOCATIONID as the selected value and LOCATIONNAME as the displayed text.
                .DeliveryLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

                '-------------------------------------------
                'Set any filter parameters on initial load.
                '-------------------------------------------
                If Not _cfg.IsInitialised Then
                    'DeliveryLocationIDFilterComboBox
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .DeliveryLocationIDFilterComboBox.SelectedValue = 3
                    'Spawn Params
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .DeliveryLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.DeliveryLocationID
                End If
                'SupplierIDFilterSelector
                If Not _cfg.IsInitialised Then
                    ' Spawn values are applied once, on first load only. The supplier name shown
                    ' in the selector is then looked up from this ID by
                    ' SupplierIDFilterSelector_SetDisplayValue.
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .SupplierID = _cfg.SpawnParameters.SupplierID
                End If
                'PurchaseOrderNoFilterTextBox
                If Not _cfg.IsInitialised Then
                    ' Like the other spawn values, this overrides the cleared value only when the
                    ' screen was opened with spawn call values.
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .PurchaseOrderNoFilterTextBox.Value = _cfg.SpawnParameters.PurchaseOrderNo
                End If
                'DeliveryFromDateFilterDatePicker
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .DeliveryFromDateFilterDatePicker.Value = _cfg.SpawnParameters.DeliveryFromDate
                End If
                'DeliveryToDateFilterDatePicker
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .DeliveryToDateFilterDatePicker.Value = _cfg.SpawnParameters.DeliveryToDate
                End If

                '--------------------------------------------------------------------
                'Get Supplier Name for any initial value assigned by spawn parameters.
                '--------------------------------------------------------------------
                SupplierIDFilterSelector_SetDisplayValue()

                Finally
                ' Restored in Finally, so a throwing fetch cannot leave events suppressed for the
                ' rest of the screen.
                WFSV.IsSuppressEvents = False
                End Try

                '-------------------------------------------------------
                'Set permissions on Filter button based on validation.
                '-------------------------------------------------------
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Checked after event suppression ends, so the Filter button reflects the
                    ' final filter values, including spawn values and the location default.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

            End With
        End Sub

        ''' <summary>
        ''' Seeds the report tab's purchase order filter from spawn parameters, only if a value was
        ''' passed and the tab is not yet initialised. Any failure is turned into an abort-and-close
        ''' on _cfg rather than rethrown.
        ''' </summary>
        Public Sub RefreshTabFilters_DeliveryCheckInReportTab()
            Try

                With _cfg.Fields

                    '----------------------------------------
                    'Set any spawn field values onto filters.
                    '----------------------------------------
                    If _cfg.SpawnParameters.DeliveryCheckInReport_PurchaseOrderID.HasValue AndAlso Not _cfg.DeliveryCheckInReportTab_IsInitialised Then .DeliveryCheckInReport_PurchaseOrderIDFilter = _cfg.SpawnParameters.DeliveryCheckInReport_PurchaseOrderID

                End With

            Catch ex As ScreenDataException
                ' Passes on the screen error's type, text and parameter details, so the
                ' critical-error display can show them.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is recorded as a generic Exception type carrying the
                ' original exception.
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Checks the abort flag in Finally, so an abort set by either catch, or one
                ' already set on _cfg, raises the critical error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub


#Region "Main Filters"

        ''' <summary>
        ''' A location is required. The purchase order number and both dates are optional: an empty
        ''' value passes, and a set value must lie within its control's MinValue..MaxValue, bounds
        ''' included.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                'DeliveryLocationIDFilterComboBox.
                If Not .DeliveryLocationIDFilterComboBox.SelectedValue.HasValue Then Return False

                'PurchaseOrderNoFilterTextBox.
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso (.PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue) Then Return False
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso (.PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue) Then Return False

                'DeliveryFromDateFilterDatePicker.
                If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso (.DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue) Then Return False
                If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso (.DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue) Then Return False

                'DeliveryToDateFilterDatePicker.
                If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso (.DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue) Then Return False
                If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso (.DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue) Then Return False

                ' Reached only when every populated filter is within range.
                Return True
            End With

        End Function

#End Region


#Region "Delivery Check In Report Tab"

        ''' <summary>
        ''' The report tab has no filter rules yet, so this always returns True.
        ''' </summary>
        Public Function DeliveryCheckInReportTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True
            End With

        End Function

#End Region

        ''' <summary>
        ''' Resolves the selector's display text from .SupplierID. When there is no ID, or the
        ''' search returns no rows, the text is cleared. When several rows come back, the first
        ''' row's SUPPLIERNAME is used.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_SetDisplayValue()
            With _cfg.Fields

                If .SupplierID.HasValue Then
                    Dim supplierCacheItem As CacheItem = DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
                    ' A failed search throws a ScreenDataException. When called from
                    ' RefreshMainFilters, the exception leaves after WFSV.IsSuppressEvents has
                    ' been reset.
                    If Not supplierCacheItem.Success Then Throw New ScreenDataException(supplierCacheItem)
                    Dim supplierData As DataTable = supplierCacheItem.Data
                    If GeneralHelpers.IsNotEmpty(supplierData) Then
                        .SupplierIDFilterSelector.Value = supplierData.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
                    Else
                        .SupplierIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Builds the tab report for the purchase order ID in the filter. A CacheItemException
        ''' clears the report and shows its user message; other exceptions reach the caller.
        ''' </summary>
        Public Sub DeliveryCheckInReportTab_BindReport()
            With _cfg.Fields

                Try
                    .DeliveryCheckInReport_TabReport = New DeliveryCheckIn.Custom.Report(.DeliveryCheckInReport_PurchaseOrderIDFilter.Value)
                Catch ex As CacheItemException
                    ' Cleared so the tab shows no report rather than one left from an earlier
                    ' purchase order.
                    .DeliveryCheckInReport_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try

            End With
        End Sub


    End Class
End Namespace
