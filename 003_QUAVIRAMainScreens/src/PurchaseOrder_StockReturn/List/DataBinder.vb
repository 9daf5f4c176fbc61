' Loads the purchase order stock return list grid and its filter panel from the data layer, using
' the controls reachable through the shared configuration's Fields. Refresh_Grid fetches header
' rows and line rows separately using the current filter values. It then merges any error rows the
' grid holds from an earlier attempt and passes both tables to the grid. RefreshMainFilters runs
' with events suppressed: it resets filters on first use, reloads the delivery location list and
' shows the supplier name. It then decides from Filters_IsValid whether the filter button is
' available.
Imports System.Data.SqlClient
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Commands
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.Helpers
Imports System.ComponentModel
Imports System.Windows.Forms


Namespace PurchaseOrder_StockReturn.List
	Public Class DataBinder

		Public Property IsDirty() As Boolean = False

		''' <summary>
		''' Shared screen configuration; every method reads and writes filter and grid controls
		''' through its Fields.
		''' </summary>
		Dim _cfg As Configuration

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		'' This procedure loads and populates the Dates Grid DataSets
		Public Sub Refresh_Grid()
			With _cfg.Fields
				''GET ALL PO HEADER RECORDS
				Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_StockReturnList.Get(.OrderFromDateFilterDatePicker.Value, .OrderToDateFilterDatePicker.Value, .DeliveryLocationIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .SupplierID)
				' A failed fetch throws before the grid is touched, so the previous grid contents
				' stay in place.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
				.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Read

				' Get the return values from the cache item
				Dim dtPurchaseOrders As DataTable = Grid_DATA.CacheItem.Data

				''GET ALL LINE AND STOCK RETURN ITEM RECORDS
				Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.Get(.OrderFromDateFilterDatePicker.Value, .OrderToDateFilterDatePicker.Value, .PurchaseOrderNoFilterTextBox.Value, .SupplierID)
				' Unlike the header query, the line query is not given the delivery location
				' filter.
				If Not Grid_DATA.ChildCacheItem.Success Then Throw New ScreenDataException(Grid_DATA.ChildCacheItem, False, False)
				Dim dtPurchaseOrderLines As DataTable = Grid_DATA.ChildCacheItem.Data

				' Add additional columns to the table
				dtPurchaseOrders.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' These defaults mark every fetched row as valid, not deleted, unchanged and
				' without error until error data overwrites them.
				dtPurchaseOrders.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtPurchaseOrders.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtPurchaseOrders.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtPurchaseOrders.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Apply row errors to data
				If .Grid.ErrorData IsNot Nothing Then
					Dim rowErrors As New List(Of String)

					' First attempt to insert any error rows that do not exist in the returned data
					For Each rowError As DataRow In .Grid.ErrorData.Rows
						' A row with no PurchaseOrderID is a row that has no stored record, so it
						' cannot be matched against fetched data.
						Dim purchaseOrderID As Integer? = rowError.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)

						If Not purchaseOrderID Is Nothing Then
							Dim rows As IEnumerable(Of DataRow) = From row As DataRow In dtPurchaseOrders.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName) = purchaseOrderID
							' No fetched row has this ID, so the error cannot be shown. The ID and
							' the error text from the first "*" onward are kept for the message.
							If rows.Any = False Then
								Dim errorText As String = rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								rowErrors.Add($"{Fields.Grid_Columns.PurchaseOrderID.ColumnName}: {purchaseOrderID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*")) + vbCrLf, "")}")
							Else
								' The fetched row's whole ItemArray is replaced by the error row's
								' values, so the grid shows the values that failed rather than the
								' stored ones.
								dtPurchaseOrders.Rows(dtPurchaseOrders.Rows.IndexOf(rows(0))).ItemArray = rowError.ItemArray
							End If
						Else
							' Unmatched rows without an ID are inserted at the top. Repeated
							' inserts at position 0 leave them in reverse order of ErrorData.
							Dim row As DataRow = dtPurchaseOrders.NewRow
							row.ItemArray = rowError.ItemArray
							dtPurchaseOrders.Rows.InsertAt(row, 0)
						End If
					Next

					' Build the list of row errors that have occurred
					If rowErrors.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False)
					End If

					' The error button is shown only if at least one error row reached the grid.
					' With 3 error rows and 1 unplaced, 3 > 1 gives Modal. With 2 error rows and
					' both unplaced, 2 > 2 fails and the button is Hidden.
					If .Grid.ErrorData.Rows.Count > rowErrors.Count Then Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal Else Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

					' The grid now carries values that are not in the database, so it is flagged
					' dirty.
					.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
					.Grid.IsDirty = False
				End If

				' Error data is cleared so that the next refresh does not apply it again.
				.Grid.ErrorData = Nothing

				.Grid.RefreshGrid(dtPurchaseOrders, dtPurchaseOrderLines)
				' Permissions are reapplied after the refresh so the new rows take the permission
				' types set above.
				.Grid.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

		Public Sub RefreshMainFilters()

			With _cfg.Fields

				' Events are suppressed while filter controls are set from code. The Finally block
				' turns them back on even if a data load throws.
				WFSV.IsSuppressEvents = True
				Try

				' Filters are cleared only before the configuration is initialised, so later
				' refreshes keep the user's choices.
				If Not _cfg.IsInitialised Then
					.DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
					.SupplierID = Nothing
					.PurchaseOrderNoFilterTextBox.Value = Nothing
					.OrderFromDateFilterDatePicker.Value = Nothing
					.OrderToDateFilterDatePicker.Value = Nothing
				End If

				FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
				If Not FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM, False, False)
				.DeliveryLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

				SupplierIDFilterSelector_SetDisplayValue()

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				' The filter button is allowed only when Filters_IsValid passes, and hidden
				' otherwise.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
				End If

			End With

		End Sub

		''' <summary>
		''' Returns True only when a delivery location is chosen and each other filter is either
		''' empty or within its control's MinValue and MaxValue. Empty optional filters pass.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			With _cfg.Fields

				If .DeliveryLocationIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				End If

				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
					Return False
				End If

				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
					Return False
				End If

				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then
					Return False
				End If

				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then
					Return False
				End If

				If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then
					Return False
				End If

				If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then
					Return False
				End If

				If Not Filters_IsSelected() Then
					Return False
				End If

			End With

			Return True
		End Function

		''' <summary>
		''' Returns True as soon as any one of the five filters has a value. It returns False only
		''' when all five are empty.
		''' </summary>
		Public Function Filters_IsSelected() As Boolean
			With _cfg.Fields
				If .DeliveryLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				End If
				If .SupplierID IsNot Nothing Then
					Return True
				End If
				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then
					Return True
				End If
				If .OrderFromDateFilterDatePicker.Value IsNot Nothing Then
					Return True
				End If
				If .OrderToDateFilterDatePicker.Value IsNot Nothing Then
					Return True
				End If
			End With

			Return False
		End Function

		''' <summary>
		''' Shows the supplier name for the stored SupplierID by searching suppliers by ID and
		''' taking the first row's name. The selector is cleared when no ID is set or the search
		''' returns no rows. A failed search throws.
		''' </summary>
		Public Sub SupplierIDFilterSelector_SetDisplayValue()
			With _cfg.Fields
				If .SupplierID IsNot Nothing Then
					Dim searchResult = CType(RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID), QUAVIRA.Common.DAL.Framework.CacheItem)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim table As DataTable = searchResult.Data
					If GeneralHelpers.IsNotEmpty(table) Then
						.SupplierIDFilterSelector.Value = table.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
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
