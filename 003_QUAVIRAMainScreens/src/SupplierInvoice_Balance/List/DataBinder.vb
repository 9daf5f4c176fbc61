' Loads the supplier invoice balance list into its grid and prepares the filter panel that drives
' that load, working entirely through the controls held in the configuration's Fields.
' RefreshMainFilters resets or keeps the filter values, loads the supplier type list into its
' combo box and flags the filter button by Filters_IsValid. Refresh_Grid then fetches rows with
' the current filter values, adds row-tracking columns, and lays back any rows held in the grid's
' ErrorData before redrawing. A failed fetch in either method is raised as a ScreenDataException
' instead of showing partial data.
Imports System.Data
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Parameters
Imports QUAVIRA.Main.Screens.SupplierInvoice_Balance.List.Events
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.PopupDialogBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.EventArguments

Namespace SupplierInvoice_Balance.List
	Public Class DataBinder

#Region "Main Class Settings"
		''' <summary>
		''' All grid, filter and button access goes through this configuration's Fields, so the
		''' binder holds no control references of its own.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(configuration As Configuration)
			Me._cfg = configuration
		End Sub

		Public Property IsDirty As Boolean = False

#End Region

		''' <summary>
		'''     Refreshes the DATA section, refetching the grid data and redrawing the grid
		'''     NOTES:Call it and DoThingsOnDataChanged after changing the filters (unless it's the filters that specifically ruin the grid / main search filters)
		'''     Call it after doing something that affects the grid, e.g. adding a row.
		'''     (See also DoThingsOnGridDataChanged() and DoThingsOnGridSelectionChanged() )
		''' </summary>
		''' <remarks></remarks>
		Public Sub Refresh_Grid()

#Region "Vars"
			Dim f As Fields = _cfg.Fields
#End Region

#Region "Get the data from the silo"
			' The filter values are passed in a fixed positional order, with the third argument
			' always Nothing; any change to the fetch's signature must keep this order.
			Grid_DATA.CacheItem = DataLayer.SupplierInvoice_Balance.[Get](
				f.DBSearchTextFilterTextBox.Value _
			, f.IsNotReconcilledFilter _
			, Nothing _
			, f.SupplierTypeIDFilterComboBox.SelectedValue _
			, f.IsActiveFilterCheckBox.IsChecked.Value,
			f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value,
			f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value)

			' A failed fetch throws before any grid state is touched, so the previous grid
			' contents and ErrorData stay as they were.
			If Not Grid_DATA.CacheItem.Success Then
				Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
			End If

#End Region

#Region "EDIT only"
			'NOTE: Some ability applied by permission, and then some more edit-only abilities not based on rights
			f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

#End Region

#Region "Add some additional columns"
			' The tracking columns are added before the error merge below, because error rows are
			' copied in whole by ItemArray and must line up with this table's columns, including
			' COLUMN_ERRORTEXT.
			Dim dt As DataTable = Grid_DATA.CacheItem.Data
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

#End Region

#Region "Any Save Invalid Rows?"
			Dim ErrOrphanedRowList As List(Of String)
			If f.Grid.ErrorData IsNot Nothing Then
				ErrOrphanedRowList = New List(Of String)
				For Each row As DataRow In f.Grid.ErrorData.Rows
					' Field(Of Integer?) gives Nothing for a DBNull SupplierID, which marks a row
					' that was never stored.
					Dim customerID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName)
					If customerID Is Nothing Then
						'new row
						Dim newRow As DataRow = dt.NewRow
						newRow.ItemArray = row.ItemArray
						' Each new row goes to position 0, so unsaved rows show at the top, in
						' reverse order: error rows A then B end up as B, A.
						dt.Rows.InsertAt(newRow, 0)
					Else
						' The Integer? comparison yields Nothing for rows without a SupplierID, so
						' those rows never match.
						Dim existingRows =
							From row1 As DataRow In dt.Rows
							Where row1.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName) = customerID
							Select row1

						If Not existingRows.Any Then
							Dim txt As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							ErrOrphanedRowList.Add($"{Fields.Grid_Columns.SupplierID.ColumnName}: {customerID}{vbCrLf}{If(txt.Substring(txt.IndexOf("*")) & vbCrLf, "")}")
						Else
							' Only the first matching row is overwritten, with every value from
							' the error row, so the user's unsaved values and error flags replace
							' the freshly fetched ones.
							dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
						End If

					End If
				Next

				If ErrOrphanedRowList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, ErrOrphanedRowList.ToArray)}", False)

				' The error button is shown only if at least one error row reached the grid: 3
				' error rows with 1 orphan gives 3 > 1 and View, while 2 rows with 2 orphans gives
				' None. Rows without a SupplierID never count as orphans.
				If f.Grid.ErrorData.Rows.Count > ErrOrphanedRowList.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
				End If

				' The grid is marked dirty because the merged error rows are still unsaved.
				f.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
				f.Grid.IsDirty = False

			End If
			' ErrorData is cleared so that a later refresh does not merge the same rows again.
			f.Grid.ErrorData = Nothing
#End Region

#Region "Refresh Grid based on filtered data"
			f.Grid.RefreshGrid(dt, Nothing)
#End Region

			' Applied last so that the runtime Edit permission and the error button's design
			' permission set above take effect together.
			f.Grid.ControlPermissions.ApplyPermissionType()
		End Sub

#Region "Tiding/Refreshing the Filters"
		''' <summary>
		'''     Reset / Refresh data on the filter panel fields
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshMainFilters()

#Region "Vars"
			Dim f As Fields = _cfg.Fields
#End Region

#Region "Set Is Suppress Events To True. ALWAYS"
			' Events are suppressed while the filters are changed in code. The Finally block sets
			' suppression back to False even if the supplier type fetch throws.
			WFSV.IsSuppressEvents = True
			Try
#End Region

#Region "If not initialised - clear off filters with defaults if they're not loaded from last time they were open"
			' The filter values are cleared only on the first load. Once initialised, the values
			' already on the panel are kept.
			If Not _cfg.IsInitialised Then
				f.DBSearchTextFilterTextBox.Value = Nothing
				f.SupplierTypeIDFilterComboBox.SelectedValue = Nothing
				f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value = Nothing
				f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value = Nothing
				f.IsActiveFilterCheckBox.IsChecked = False
				f.IsNotReconcilledFilter = False
			End If
#End Region

#Region "Get the data from the silo"
			FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM = DataLayer.SupplierType.[Get]
			If Not FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Success Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM, False, False)
			End If

#End Region

#Region "Initialise ComboBoxes"
			' The combo box is given fresh supplier type data on every call, using SUPPLIERTYPEID
			' as the value and SUPPLIERTYPENAME as the text.
			f.SupplierTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID, QUAVIRA.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME)

#End Region

#Region "Set the Control ListBlockDefaults values"
			' On the first load these two flags end up True when the screen was opened without a
			' spawn call value. With one, they keep the False set above.
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsActiveFilterCheckBox.IsChecked = True
			End If
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsNotReconcilledFilter = True
			End If
#End Region

#Region "Set Is Suppress Events To False. ALWAYS"
			Finally
			WFSV.IsSuppressEvents = False
			End Try
#End Region

#Region "If filters are valid then the filter button should be willing to offer the default gear, else red ring"
			' This is evaluated after suppression ends and reads the values just set, so the
			' filter button always reflects the final filter state.
			If _cfg.DataBinder.Filters_IsValid Then
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
			End If
#End Region

			f = Nothing
		End Sub

#End Region

		''' <summary>
		''' Each date picker is checked only against its own MinValue and MaxValue. The first value
		''' found out of range returns False.
		''' </summary>
		Public Function Filters_IsValid() As Boolean

			Dim f As Fields = _cfg.Fields

			If f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value <
				f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MinValue Then Return False
			If f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value >
				f.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MaxValue Then Return False

			If f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value <
				f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.MinValue Then Return False
			If f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value >
				f.LastUnallocatedPurchaseOrderDateToFilterDatePicker.MaxValue Then Return False

			Return True


		End Function

	End Class
End Namespace
