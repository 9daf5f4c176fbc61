' Loads and saves the data for a bonded stock transfer list screen: it fills the product filter
' and the purchase order selector, loads the stock summary grid for the chosen purchase order and
' product, and sends changed rows back through the data layer. Grid_Save gathers the rows whose
' save failed into the grid's ErrorData. The next Refresh_Grid merges those rows back into the
' freshly loaded table, so failed edits stay visible and the grid stays dirty. RefreshMainFilters
' turns events off while it resets and fills the filters, then shows the filter button only when
' Filters_IsValid passes.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers


Namespace BondedStockTransfer.List
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration


		Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Property IsDirty As Boolean = False


#Region " Refresh "


		Public Sub Refresh_Grid()

			Dim f = _cfg.Fields

			'Refresh Grid Combo data
			RefreshGridCombos_Grid()


			' / REFRESH THE MAIN GRID \

			RefreshGridCombos_Grid()
			' Loads the rows for the current purchase order and selected product. A failed load
			' throws before the grid or ErrorData is touched.
			Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedStockSummary.Get(f.PurchaseOrderID, f.ProductIDFilterComboBox.SelectedValue)
			If Grid_DATA.CacheItem.Success = False Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
			f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			With gridData
				' These five state columns do not come from the data layer. Every freshly loaded
				' row starts valid, unchanged, not deleted and without errors. ErrorData is cloned
				' from this same layout in Grid_Save, and rows are copied back through ItemArray,
				' which matches values by position, so the column order must stay the same.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			End With


			' / OLD ErrorData GETS COPIED TO THE TOP OF THE GRID \
			If f.Grid.ErrorData IsNot Nothing Then
				Dim RowsNoLongerExist As New List(Of String)

				' An error row with an ID overwrites the matching reloaded row. An error row
				' without an ID is inserted at the top instead. Each insert goes to index 0, so
				' unsaved rows A then B end up shown as B, A.
				For Each row As DataRow In f.Grid.ErrorData.Rows
					Dim rowId = row.Field(Of Integer?)(Fields.Grid_Columns.ID.ColumnName)

					If rowId.HasValue Then

						'This will enable the grid to update existing rows correctly

						Dim rows As IEnumerable(Of DataRow) = From rRow As DataRow In gridData.Rows
															   Where rRow.Field(Of Integer?)(Fields.Grid_Columns.ID.ColumnName) = rowId
															   Select rRow


						If Not rows.Any() Then
							Dim originalErrorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

							' The message gives the row ID and the error text from its first
							' asterisk onward.
							RowsNoLongerExist.Add($"{Fields.Grid_Columns.ID.ColumnName}: {rowId}{vbNewLine}{originalErrorText.Substring(originalErrorText.IndexOf("*")) & vbNewLine}")
						Else
							' The whole ItemArray is copied, including the error flag and text, so
							' the failed edit replaces the values just loaded from the database.
							gridData.Rows(gridData.Rows.IndexOf(rows(0))).ItemArray = row.ItemArray

						End If
					Else
						Dim newRow = gridData.NewRow()
						newRow.ItemArray = row.ItemArray
						gridData.Rows.InsertAt(newRow, 0)

					End If

				Next

				If RowsNoLongerExist.Count > 0 Then
					MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, RowsNoLongerExist.ToArray())}", False)

				End If

				' The error button stays visible but disabled when at least one error row reached
				' the grid. For example, 3 error rows with 1 missing leaves it disabled, while 3
				' error rows with all 3 missing hides it.
				If f.Grid.ErrorData.Rows.Count > RowsNoLongerExist.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

				End If

				'Set grid as dirty as there are unsaved transactions
				f.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
				f.Grid.IsDirty = False

			End If


			' Clearing ErrorData after the merge stops the next refresh from merging the same rows
			' again. The next Grid_Save rebuilds it when a row fails.
			f.Grid.ErrorData = Nothing
			f.Grid.RefreshGrid(gridData)
			f.Grid.ControlPermissions.ApplyPermissionType()

		End Sub

		''' <summary>
		''' Reloads the location list that supplies the choices for the NewLocationID grid column. A
		''' failed load throws.
		''' </summary>
		Private Sub RefreshGridCombos_Grid()

			Dim f = _cfg.Fields

			'LocationID
			Grid_DATA.NewLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False)
			If Grid_DATA.NewLocationID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(Grid_DATA.NewLocationID_CACHEITEM)
			f.Grid.SetComboData(Fields.Grid_Columns.NewLocationID, Grid_DATA.NewLocationID_CACHEITEM?.Data)

		End Sub

		Public Sub RefreshMainFilters()
			Dim f = _cfg.Fields

			' The flag is cleared in Finally, so a data error thrown below cannot leave events
			' suppressed.
			WFSV.IsSuppressEvents = True
			Try
			' /RESET THE FILTERS TO THEIR DEFAULTS\
			If Not _cfg.IsInitialised Then
				f.PurchaseOrderID = Nothing
				f.ProductIDFilterComboBox.SelectedValue = Nothing
			End If

			'ProductID
			FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False)
			If FILTER_PANEL_DATA.ProductID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
			f.ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME)


			Call PurchaseOrderIDFilterSelector_SetDisplayValue()



			Finally
				WFSV.IsSuppressEvents = False
			End Try


			' The button state is worked out after events resume. It depends only on whether a
			' purchase order is set.
			If _cfg.DataBinder.Filters_IsValid Then
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If

		End Sub

		Public Function Filters_IsValid() As Boolean
			Dim f = _cfg.Fields

			If f.PurchaseOrderID Is Nothing Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Looks up the purchase order by its ID and shows its text in the selector. The selector
		''' is cleared when there is no ID or no matching row.
		''' </summary>
		Public Sub PurchaseOrderIDFilterSelector_SetDisplayValue()
			Dim f = _cfg.Fields

			' / UPDATE THE PurchaseOrderIDFilterSelector WITH THE NEW DisplayValue \
			If f.PurchaseOrderID IsNot Nothing Then
				Dim searchResult = RENNONOR.DataLayer.PurchaseOrder_Search.Get(Nothing, f.PurchaseOrderID, Nothing)
				If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
				Dim dt = searchResult.Data

				If GeneralHelpers.IsNotEmpty(dt) Then
					f.PurchaseOrderIDFilterSelector.Value = dt.Rows(0).Field(Of String)(PurchaseOrder_Search.Fields.PURCHASEORDERNOTEXT).ToString()
				Else
					f.PurchaseOrderIDFilterSelector.Value = Nothing
				End If
			Else
				f.PurchaseOrderIDFilterSelector.Value = Nothing
			End If
		End Sub

#End Region


#Region " Save Methods "


		Public Function Grid_Save() As Boolean

			Dim f = _cfg.Fields
			If f.Grid.IsDirty Then

				' Counts are reset only when there is something to save. A clean grid returns
				' IsSuccess from the earlier counts.
				f.Grid.ResetCounts()

				' Only rows that have definitely changed and are not deleted are sent. A null
				' HasChanged, or a true IsDeleted, makes the row skipped through
				' GetValueOrDefault.
				For Each changedRow As DataRow In f.Grid.Data _
					.AsEnumerable() _
					.Where(Function(row) (row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault()) _
					.Select(Function(row) row)

					' Both quantities arrive as Decimal and are converted with CType, which rounds
					' half to even, so 2.5 becomes 2 and 3.5 becomes 4.
					Dim result As ProcResult = RENNONOR.DataLayer.BondedStock_Multi.Execute(
						changedRow.Field(Of Integer?)(BondedStockSummary.Fields.LOCATIONID),
						changedRow.Field(Of Integer?)(BondedStockSummary.Fields.NEWLOCATIONID),
						changedRow.Field(Of String)(BondedStockSummary.Fields.NEWROTATIONNO),
						changedRow.Field(Of Integer?)(BondedStockSummary.Fields.PURCHASEORDERLINEID),
						changedRow.Field(Of String)(BondedStockSummary.Fields.ROTATIONNO),
						changedRow.Field(Of Integer?)(BondedStockSummary.Fields.PRODUCTID),
						CType(changedRow.Field(Of Decimal?)(BondedStockSummary.Fields.CURRENTCLIENTSTOCKQTY), Integer?),
						CType(changedRow.Field(Of Decimal?)(BondedStockSummary.Fields.CURRENTSTOCKQTY), Integer?))

					' Only failures that are not validation failures are logged. Every failure
					' puts its message and flag on the row so Refresh_Grid can show them again.
					If Not result.Success Then
						'Check whether the failure is a validation failure
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

						'Display error message on screen for user
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())

						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' ErrorData is created on the first failure as an empty clone of the
						' grid's schema. This keeps each imported row in the column layout that
						' Refresh_Grid copies back.
						If f.Grid.ErrorData Is Nothing Then
							f.Grid.ErrorData = f.Grid.Data.Clone()
						End If
						f.Grid.ErrorData.ImportRow(changedRow)

						f.Grid.ErrorCount += 1
					Else
						f.Grid.SuccessCount += 1
					End If
				Next

			End If

			' / RETURN saved status \
			Return f.Grid.IsSuccess

		End Function


#End Region


	End Class


End Namespace
