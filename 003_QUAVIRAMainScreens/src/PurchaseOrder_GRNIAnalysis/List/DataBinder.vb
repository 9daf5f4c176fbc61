Imports CloudStreet.WinForms.Helpers

Namespace PurchaseOrder_GRNIAnalysis.List
	''' <summary>
	''' Loads the filter lists and grid data, and applies past row errors to the loaded rows.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Sub Refresh_Grid()
			Dim Fields As Fields = _cfg.Fields

			' SupplierID and the selected currency may be Nothing and are passed on as they are.
			' The order-from date has already passed Filters_IsValid.
			Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.Get(Fields.CurrencyIDFilterComboBox.SelectedValue, Fields.SupplierID, Fields.OrderFromDateFilterDatePicker.Value)

			' A failed load becomes a ScreenDataException, which Refresh catches before closing
			' the screen.
			If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

			' Ensure that the grid is visible.
			Fields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Full

			' ---------------------------------------------------------------------------------
			' Column setup
			' --------------------------------------------------------------------------------
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			With gridData
				' Add the ISVALID column.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Add the ISDELETED column.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' Add the HASCHANGED column.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' Add the error flag transaction column.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' Add the error text transaction column.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
			End With

			If Fields.Grid.ErrorData IsNot Nothing Then
				' Past errors were retrieved.
				Dim rowErrorUnresolveable As New Generic.List(Of String)
				For Each rowErrored As DataRow In Fields.Grid.ErrorData.Rows
					' Error rows are matched to loaded rows by PurchaseOrderID. An error row with
					' no ID is a new row.
					Dim errorPurchaseOrderID As Integer? = rowErrored.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)
					' Must do another loop to find the first unique pk  that has been affected by an error.
					If errorPurchaseOrderID.HasValue Then
						Dim rowsResolved = From row As DataRow In gridData.Rows
															 Let rowPurchaseOrderID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)
															 Where rowPurchaseOrderID.HasValue = True AndAlso rowPurchaseOrderID = errorPurchaseOrderID
															 Select row
						' An error with no matching loaded row cannot be shown on the grid, so it
						' is collected for the warning.
						If Not rowsResolved.Any Then
							' Error row is unacheivable.
							Dim errorText As String = rowErrored.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

							' Each entry gives the column name and ID, then the error text from
							' its first "*", e.g. "PurchaseOrderID: 42", a line break, then the
							' text.
							rowErrorUnresolveable.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.PurchaseOrderID.ColumnName, errorPurchaseOrderID, vbNewLine, errorText.Substring(errorText.IndexOf("*")) & vbNewLine & vbNullString))
						Else
							' Overwrite, error row will be displayed on the grid.
							Dim indexRow As Integer = gridData.Rows.IndexOf(rowsResolved(0))
							' Only the first matching row is replaced, and the whole row, error
							' columns included, takes the error row's values.
							gridData.Rows(indexRow).ItemArray = rowErrored.ItemArray
						End If
					Else
						' Add the row from the past error which is a new row.
						Dim rowError As DataRow = gridData.NewRow
						rowError.ItemArray = rowErrored.ItemArray
						' New rows go in at index 0, so later error rows end up above earlier
						' ones.
						gridData.Rows.InsertAt(rowError, 0)
					End If
				Next
				' Check if a warning should be displayed
				If rowErrorUnresolveable.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowErrorUnresolveable.ToArray)))
				End If
				' Toggle the error body column show/hide.
				If _cfg.Fields.Grid.ErrorData.Rows.Count > rowErrorUnresolveable.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
				End If
				' Set the dirty flag.
				_cfg.Fields.Grid.IsDirty = True
			Else
				' Ensure the error column is hidden, if there is no error data.
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
				' Ensure the dirty flag is clear.
				_cfg.Fields.Grid.IsDirty = False
			End If

			' Clear the error data, for the next refresh.
			_cfg.Fields.Grid.ErrorData = Nothing
			' Load the grid.
			Fields.Grid.RefreshGrid(gridData)
			' After grid load, set the permissions.
			Fields.Grid.ControlPermissions.ApplyPermissionType()
		End Sub

		''' <summary>
		''' Events are suppressed while filter values are set, so that change handlers do not fire.
		''' </summary>
		Public Sub RefreshMainFilters()
			Dim Fields As Fields = _cfg.Fields

			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			Try

			' Get filter state values.
			If Not _cfg.IsInitialised Then
				' First load clears every filter before the defaults are applied.
				Fields.SupplierID = Nothing
				Fields.CurrencyIDFilterComboBox.SelectedValue = Nothing
				Fields.OrderFromDateFilterDatePicker.Value = Nothing
			End If

			' Refresh the data.
			FILTER_PANEL_DATA.CurrencyID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.Get()

			If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)

			' Initialise the controls
			Fields.CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

			If Not _cfg.IsInitialised Then
				If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
					' The default date comes from the first config row. With no row the date stays
					' Nothing, which fails Filters_IsValid. This applies only when the screen is
					' not spawned with a call value.
					Fields.OrderFromDateFilterDatePicker.Value = Common.Helpers.RENNONOR.DataLayer.Config.Get.Data.AsEnumerable().FirstOrDefault()?.Field(Of Date?)(Common.DAL.Silos.Config.Fields.SAGEFROMDATE)
				End If
			End If

			SupplierIDFilterSelector_SetDisplayValue()

			Finally
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try

			' Based on the control set the permission levels
			If _cfg.DataBinder.Filters_IsValid Then
				' The Filter button is hidden until the date filter is valid.
				Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
			Else
				Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
			End If
		End Sub

		''' <summary>
		''' Only the order-from date is checked. Supplier and currency may be empty.
		''' </summary>
		Public Function Filters_IsValid() As Boolean

			With _cfg.Fields
				'
				' From Date
				' -	Value cannot be less than minimum value
				' -	Value cannot be greater than maximum value
				'
				If (Not .OrderFromDateFilterDatePicker.Value.HasValue) _
				OrElse (.OrderFromDateFilterDatePicker.Value.HasValue AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue) _
				OrElse (.OrderFromDateFilterDatePicker.Value.HasValue AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue) Then
					' Fails when the date is Nothing or outside the picker's MinValue to MaxValue
					' range.
					Return False
				End If

			End With

			Return True
		End Function

		''' <summary>
		''' Shows the supplier name for SupplierID. If the ID is not found, only the display is
		''' cleared and SupplierID keeps its value.
		''' </summary>
		Public Sub SupplierIDFilterSelector_SetDisplayValue()
			Dim Fields As Fields = _cfg.Fields

			' Validate the current filter selector value.
			If Fields.SupplierID IsNot Nothing Then
				' The current form pk filter ID is set, check its values.
				Dim searchResult = Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(,, Fields.SupplierID)
				If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
				Dim DT As DataTable = searchResult.Data

				If Common.Helpers.GeneralHelpers.IsNotEmpty(DT) Then
					' Pk data found.
					Fields.SupplierIDFilterSelector.Value = DT.Rows(0).Field(Of String)(Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
				Else
					' Pk data not found.
					Fields.SupplierIDFilterSelector.Value = Nothing
				End If
			Else
				' No pk filter ID is set.
				Fields.SupplierIDFilterSelector.Value = Nothing
			End If
		End Sub

	End Class
End Namespace
