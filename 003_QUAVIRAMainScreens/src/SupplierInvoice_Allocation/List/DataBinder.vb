' Drives a supplier invoice allocation list screen: it loads reconciliation rows for the chosen
' supplier and date filters into a grid, validates the filters and saves rows the user marked as
' deleted. Grid_Save sends a delete for each flagged row and copies any failed row, with its error
' text, into Grid.ErrorData. Refresh_Grid then fetches fresh data, merges those failed rows back
' in and clears ErrorData. RefreshMainFilters resets the filters before initialisation, shows the
' supplier name and enables the filter button only when Filters_IsValid passes.
Imports QUAVIRA.Cacheing
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DropDowns
Imports CloudStreet.WinForms.Helpers

Namespace SupplierInvoice_Allocation.List
Public Class DataBinder

	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	Public Property IsDirty As Boolean = False

	Public Sub Refresh_Grid()
		With _cfg.Fields
			' A failed fetch throws, so nothing below runs and the grid keeps its previous
			' contents.
			Grid_DATA.CacheItem = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, Nothing, .SupplierID)
			If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

			.Grid.ControlPermissions.RuntimePermissionType = PermissionType.EditDelete
			Dim tbl = Grid_DATA.CacheItem.Data
			' These bookkeeping columns are added before error rows are merged. ErrorData is
			' cloned from the grid's data, which already has these columns, so ItemArray copies
			' only line up once they exist. Defaults mark every fetched row as valid, not deleted,
			' unchanged and error free.
			tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


			' This needs to occur after the grid refresh
			If .Grid.ErrorData IsNot Nothing Then
				Dim nonReturnedRows As New List(Of String)
				For Each errorRow As DataRow In .Grid.ErrorData.Rows
					' A row with an InvoiceID replaces the fetched row with the same ID. A row
					' without one has no database match, so it is inserted as a new row.
					Dim invoiceID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.InvoiceID.ColumnName)

					If invoiceID.HasValue Then
						Dim rows = From row As DataRow In tbl.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.InvoiceID.ColumnName) = invoiceID Select row

						If Not rows.Any Then
							Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							' The message records the invoice ID and the part of the error text
							' that starts at its first asterisk.
							nonReturnedRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.InvoiceID.ColumnName, invoiceID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
						Else
							Dim index = tbl.Rows.IndexOf(rows(0))
							' The failed row's values overwrite the fetched values, so the user
							' sees their own edits and the error flag instead of the database
							' copy.
							tbl.Rows.Item(index).ItemArray = errorRow.ItemArray
						End If
					Else
						Dim newRow = tbl.NewRow
						newRow.ItemArray = errorRow.ItemArray
						' Inserting at index 0 puts unsaved failed rows at the top of the grid.
						tbl.Rows.InsertAt(newRow, 0)
					End If
				Next
				If nonReturnedRows.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, nonReturnedRows.ToArray)))
				End If

				' The error button shows only if at least one error row landed on the grid. For
				' example, 3 error rows with 3 unmatched rows hide it. The grid stays dirty so the
				' merged rows can be saved again.
				If .Grid.ErrorData.Rows.Count > nonReturnedRows.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
				End If
				.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
				.Grid.IsDirty = False
			End If
			' Clearing ErrorData stops the same errors from being merged again on the next
			' refresh.
			.Grid.ErrorData = Nothing

			.Grid.RefreshGrid(tbl)

			'Setting vew permission settings this needs to be done after the grid is loaded as the design permissions could change
			.Grid.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Public Sub RefreshMainFilters()
		With _cfg.Fields
			' Change events are suppressed while filter values are set in code. Finally restores
			' them even if the supplier lookup throws.
			WFSV.IsSuppressEvents = True
			Try

			If Not _cfg.IsInitialised Then
				.SupplierID = Nothing
				.DateFromFilterDatePicker.Value = Nothing
				.DateToFilterDatePicker.Value = Nothing
			End If

			SupplierIDFilterSelector_SetDisplayValue()


			Finally
			WFSV.IsSuppressEvents = False
			End Try

			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Add
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
			End If

		End With
	End Sub

	Public Function Filters_IsValid() As Boolean
		With _cfg.Fields
			' An empty date compares as Nothing, which If treats as False, so it passes these
			' range checks. Filters_IsSelected then requires at least one filter.
			If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
			If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
			If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
			If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
			If Not Filters_IsSelected() Then Return False
		End With

		Return True
	End Function

	Public Function Filters_IsSelected() As Boolean
		With _cfg.Fields
			' The label is cleared first, so its message shows only while no filter is selected.
			.Filter_ValidationLabel.Caption = ""
			If .SupplierID.HasValue Then
				Return True
			ElseIf .DateFromFilterDatePicker.Value.HasValue Then
				Return True
			ElseIf .DateToFilterDatePicker.Value.HasValue Then
				Return True
			Else
				.Filter_ValidationLabel.Caption = "Please select at least one filter"
				Return False
			End If
		End With
	End Function

	Public Sub SupplierIDFilterSelector_SetDisplayValue()
		With _cfg.Fields
			If .SupplierID.HasValue Then
				' The supplier ID is looked up to show the supplier's name. An empty result clears
				' the displayed value.
				Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
				If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
				Dim supplierTbl = searchResult.Data
				If GeneralHelpers.IsNotEmpty(supplierTbl) Then
					.SupplierIDFilterSelector.Value = supplierTbl.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
				Else
					.SupplierIDFilterSelector.Value = Nothing
				End If
			Else
				.SupplierIDFilterSelector.Value = Nothing
			End If

		End With
	End Sub

	Public Function Grid_Save() As Boolean

		With _cfg.Fields

			' A clean grid sends nothing and returns Grid.IsSuccess as it stands.
			If .Grid.IsDirty Then
				' Counts are reset so ErrorCount and SuccessCount reflect only this save.
				.Grid.ResetCounts()

				'Deleted
				For Each deletedRow In From row In .Grid.Data.AsEnumerable Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row
					' Only deletions are sent. Rows whose deleted flag is Nothing fail the Where
					' test and are skipped.
					Dim db = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Delete(deletedRow.Field(Of Integer?)(SupplierInvoiceReconciliation.Fields.INVOICEID), deletedRow.Field(Of Integer?)(SupplierInvoiceReconciliation.Fields.PURCHASEORDERID))
					If Not db.Success Then
						' Only non-validation failures are logged, but every failure is flagged on
						' the row.
						If db.IsNotValidation Then MainForm.LogScreenProcResultError(db)
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, db.UserErrorMessage)
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If .Grid.ErrorData Is Nothing Then
							' ErrorData is created on the first failure with the grid's schema, so
							' imported rows keep all columns for the later merge.
							.Grid.ErrorData = .Grid.Data.Clone
						End If
						.Grid.ErrorData.ImportRow(deletedRow)
						.Grid.ErrorCount += 1
					Else
						.Grid.SuccessCount += 1
					End If
				Next

			End If

		End With

		Return _cfg.Fields.Grid.IsSuccess
	End Function

End Class
End Namespace
