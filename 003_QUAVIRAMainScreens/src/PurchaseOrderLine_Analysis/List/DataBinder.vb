Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers

Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common

Namespace PurchaseOrderLine_Analysis.List
Public Class DataBinder

#Region "Objects"

	Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

	Public Property IsDirty As Boolean = False

#End Region

	Sub New(ByVal configuration As Configuration)
		_cfg = configuration
	End Sub

#Region "Functions"

#Region "Load Cache Data"

	''' <summary>
	''' Reloads the grid from the data layer using the current filters. It then adds the client-side
	''' tracking columns, merges error rows from the last save, and binds the result.
	''' </summary>
	Public Sub Refresh_Grid()

		With _cfg.Fields

			' Clear all Grid data held on the client, as now have fresh data from the server
			Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.Get(
				.PurchaseOrderNoFilterTextBox.Value, .ProductID, .OrderStatusIDFilterComboBox.SelectedValue, .ProducerIDFilterComboBox.SelectedValue)

			' A failed load throws ScreenDataException. Configuration.Refresh catches it and
			' aborts the screen.
			If Not Grid_DATA.CacheItem.Success Then
				Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
			End If

			'bind data to grid
			.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

			' Add in special columns needed to handle advanced grid functionality
			' (these columns could also be hidden from the grid and in the Grid.Initialise() function or defined in the grid layout designer)

			' Add in the IsValid Column
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			gridData.Columns.Add(
			New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

			' Add in the IsDeleted Column 
			gridData.Columns.Add(
			New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

			' Add in the HasChanged Column 
			gridData.Columns.Add(
			New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

			' Add in the ErrorFlag Column
			gridData.Columns.Add(
			New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

			' Add in the ErrorText Column
			gridData.Columns.Add(
			New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			' merge any error data into the main data table
			If .Grid.ErrorData IsNot Nothing Then
				' combine the error and grid data tables, giving precendence to the error rows
				' (note that we are doing a manual merge to using Datatable.Merge because of undesired changes in
				' column header captions, widths and data types).
				Dim merge_Errors As New List(Of String)
				Dim idBeingMerged As Integer?
				For Each errorRow As DataRow In .Grid.ErrorData.Rows
					' Error rows are matched on PurchaseOrderLineID. A null ID marks a row that
					' was never saved.
					idBeingMerged = errorRow.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName)
					If idBeingMerged.HasValue Then
						' find the matching row in the main grid data table and replace it with the error row data
						Dim matchingrows = From row As DataRow In gridData.Rows
										   Where row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) = idBeingMerged Select row
						' Only the first matching row is overwritten. Copying ItemArray requires
						' the error table's columns to line up with this table, including the five
						' tracking columns added above.
						If Not matchingrows.Any Then
							' we can't error the current row as we didn't find any data to hang it on, so tell the user why cannot find the data
							Dim errormessage As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							' Only the text from the first "*" onward is kept. For example, "Save
							' failed * Qty required" becomes "* Qty required".
							merge_Errors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.PurchaseOrderLineID.ColumnName, idBeingMerged, vbCrLf, errormessage.Substring(errormessage.IndexOf("*")) & vbCrLf & ""))
						Else
							' we found an existing row in the local grid data table that matches the error row, so over-write the grid row with the error row
							gridData.Rows(gridData.Rows.IndexOf(matchingrows(0))).ItemArray = errorRow.ItemArray
						End If
					Else
						' if no id, then it is a new row, so insert error row as the first row in the grid view
						Dim newRow As DataRow = gridData.NewRow
						newRow.ItemArray = errorRow.ItemArray
						' Each unsaved row is inserted at the top. With several unsaved rows, the
						' grid shows them in reverse order of the error table.
						gridData.Rows.InsertAt(newRow, 0)
					End If
				Next

				' Unmatched errors are reported in one message box instead of being dropped
				' silently.
				If merge_Errors.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, merge_Errors.ToArray)))
				End If

				' make error button visible if at least 1 row (didn't have error merge issue) is found in error table
				If .Grid.ErrorData.Rows.Count > merge_Errors.Count Then
					' The button shows if at least one error row was merged. For example, with 3
					' error rows and 1 unmatched, 3 > 1, so it is enabled.
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
				End If

				' Dirty because the merged rows carry edits that were never saved.
				.Grid.IsDirty = True

			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
				.Grid.IsDirty = False
			End If

			' Cleared so errors are merged only once. The next refresh shows plain server data.
			.Grid.ErrorData = Nothing

			.Grid.RefreshGrid(gridData)

			.Grid.ControlPermissions.ApplyPermissionType()

		End With

	End Sub
	''' <summary>
	''' On the first load, clears the filters and applies spawn values. On every call, reloads the
	''' producer and status lists and resets the filter button.
	''' </summary>
	Public Sub RefreshMainFilters()

		With _cfg.Fields

			' Suppressed so that setting filter values and list sources does not fire the change
			' handlers.
			WFSV.IsSuppressEvents = True
			Try

			If Not _cfg.IsInitialised Then
				.PurchaseOrderNoFilterTextBox.Value = Nothing
				.ProductID = Nothing
				.ProducerIDFilterComboBox.SelectedValue = Nothing
				.OrderStatusIDFilterComboBox.SelectedValue = Nothing
			End If

			If Not _cfg.IsInitialised Then
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					' Both spawn values are applied whenever HasSpawnCallValue is set, even if one
					' of them is Nothing.
					.PurchaseOrderNoFilterTextBox.Value = _cfg.SpawnParameters.PurchaseOrderNo
				End If
			End If

			If Not _cfg.IsInitialised Then
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					.ProductID = _cfg.SpawnParameters.ProductID
				End If
			End If

			FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
			If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
			.ProducerIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data,
				Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

			FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = RENNONOR.DataLayer.PurchaseOrderStatus.Get(True)
			If Not FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OrderStatusID_CACHEITEM, False, False)
			.OrderStatusIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Data,
				PurchaseOrderStatus.Fields.ORDERSTATUSID, PurchaseOrderStatus.Fields.ORDERSTATUSNAME)

			ProductIDFilterSelector_SetDisplayValue()

			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' The filter button stays hidden until the filters are valid.
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
			End If

		End With

	End Sub

#End Region

#Region "Validation Rules"

	''' <summary>
	''' Valid when the purchase order number, if given, lies within the text box's MinValue and
	''' MaxValue, and at least one filter is set. The validation label is updated only when the
	''' range checks pass.
	''' </summary>
	Public Function Filters_IsValid() As Boolean

		With _cfg.Fields

			If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
				Return False
			ElseIf .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
				Return False
			ElseIf Not Filters_IsSelected() Then
				Return False
			End If
			Return True

		End With

	End Function
	Public Function Filters_IsSelected() As Boolean

		With _cfg.Fields

			' Cleared first, so the message remains only when no filter is set.
			.Filter_ValidationLabel.Caption = ""

			If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then Return True
			If .ProductID IsNot Nothing Then Return True
			If .ProducerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If .OrderStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

			.Filter_ValidationLabel.Caption = "Please select at least one filter"
			Return False

		End With

	End Function

#End Region

#Region "Helper Functions"

	''' <summary>
	''' Looks up the product's full name for display. If the search finds nothing, the selector is
	''' blank while ProductID stays set.
	''' </summary>
	Public Sub ProductIDFilterSelector_SetDisplayValue()

		With _cfg.Fields

			If .ProductID IsNot Nothing Then

				Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(
						Nothing, False, .ProductID, Nothing, Nothing,
						False, False, False, False,
						Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
						False, False, False, False)
				If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
				Dim dataTable As DataTable = searchResult.Data

				If (GeneralHelpers.IsNotEmpty(dataTable)) Then

					' Only the first row of the search result is used.
					.ProductIDFilterSelector.Value = dataTable.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString

				Else

					.ProductIDFilterSelector.Value = Nothing

				End If

			Else

				.ProductIDFilterSelector.Value = Nothing

			End If

		End With

	End Sub

#End Region

#End Region

End Class
End Namespace
