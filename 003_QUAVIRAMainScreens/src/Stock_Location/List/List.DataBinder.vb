' Loads the stock-by-location list screen: RefreshMainFilters fills every filter list, applies
' reset, spawn-call or default filter values, and sets which filter controls and the filter button
' are available, while Refresh_Grid queries the grid rows using the filter values those steps
' leave in place. Error rows already held on the grid are merged into the fresh data before it is
' shown, and the error-button column is shown or hidden to match. State is shared through the
' configuration's Fields and through the cache holders Grid_DATA and FILTER_PANEL_DATA. Every
' data-layer call that reports failure is turned into a ScreenDataException, which stops the
' refresh at that point.
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Stock_Location.List
Partial Public Class DataBinder

	''' <summary>
	''' Shared screen configuration giving access to the filter and grid controls, the initialised
	''' flag, spawn parameters and the screen's DataBinder.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	Public Property IsDirty As Boolean = False

	''' <summary>
	''' Rebuilds the grid from the current filter values, carries any error rows held on the grid
	''' into the new data, and then redraws the grid and applies its permissions.
	''' </summary>
	Public Sub Refresh_Grid()
		' Arguments are positional, so their order must match the data-layer method's parameter
		' list shown in the trailing comments; reordering a line silently sends a value to the
		' wrong parameter.
		With _cfg.Fields

			'update the grids production datasource
			Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.Get(
				CStr(.DBSearchTextFilterTextBox.Value), '@SearchText [varchar](1000) = NULL,
				.ColourIDFilterComboBox.SelectedValue, '@ColourID [int] = NULL,
				.HasStockFilterCheckBox.IsChecked.Value, '@HasStock [bit]
				.IsActiveFilterCheckBox.IsChecked.Value, '@IsActive [bit] = NULL,
				.IsAgencyFilterCheckBox.IsChecked.Value, '@IsAgency [bit] = NULL,
				.IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, '@IsAgencyOrVindies [bit] = NULL,
				.IsBiodynamicFilterCheckBox.IsChecked.Value, '@IsBiodynamic [bit] = NULL,
				.IsFineWineFilterCheckBox.IsChecked.Value, '@IsFineWine [bit] = NULL,
				.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, '@IsNotAgencyAndNotVindies [bit] = NULL,
				.IsOrganicFilterCheckBox.IsChecked.Value, '@IsOrganic [bit] = NULL,
				.IsSparklingFilterCheckBox.IsChecked.Value, '@IsSparkling [bit] = NULL,
				.IsVeganFilterCheckBox.IsChecked.Value, '@IsVegan [bit] = NULL,
				.IsVegetarianFilterCheckBox.IsChecked.Value, '@IsVegetarian [bit] = NULL,
				.IsVindiesFilterCheckBox.IsChecked.Value, '@IsVindies [bit] = NULL,
				.LocationIDFilterComboBox.SelectedValue, '@LocationID [int] = NULL,
				.ProductCategoryIDFilterComboBox.SelectedValue, '@ProductCategoryID [int] = NULL,
				.ProductID, '@ProductID [int] = NULL,
				.ProductSubCategoryIDFilterComboBox.SelectedValue, '@ProductSubCategoryID [int] = NULL,
				.ProductTagIDFilterComboBox.SelectedValue, '@ProductTagID [int] = NULL,
				.ProductTypeIDFilterComboBox.SelectedValue, '@ProductTypeID [int] = NULL,
				.ProductVarietyIDFilterComboBox.SelectedValue, '@ProductVarietyID [int] = NULL,
				.RegionIDFilterComboBox.SelectedValue, '@RegionID [int] = NULL,
				.SupplierID, '@SupplierID [int] = NULL,
				.ProducerIDFilterComboBox.SelectedValue '@ProducerID [int] = NULL
				)

			' The result is checked before its Data is touched, so a failed query never reaches
			' the grid.
			If (Grid_DATA.CacheItem.Success = False) Then
				Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
			End If

			'check that the user has permission to see the data on the grid
			.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Modal

			'add required columns to table for use in the screen/component
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			With gridData
				' These five screen-only columns are not in the query result; adding a column with
				' a DefaultValue fills that value into rows already in the table, so every fetched
				' row starts valid, not deleted, unchanged, error-free and with empty error text.
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
			End With
			' ErrorData holds rows that carry errors; each is matched to the fresh data by
			' ProductID so its values and error text replace the fetched row.
			If (.Grid.ErrorData IsNot Nothing) Then
				Dim myRowsFailedToPickUp = New List(Of String)
				For Each serverRowWithError As DataRow In .Grid.ErrorData.Rows
					Dim productID = serverRowWithError.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
					If productID.HasValue Then
						' Compares nullable integers, so fetched rows whose ProductID is null
						' never match an error row.
						Dim existingGridRow = gridData.Rows.Cast(Of DataRow)().
							Where(Function(row As DataRow) row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = productID).
							Select(Function(row As DataRow) row)
						If (existingGridRow.Any = False) Then
							Dim errorText As String = serverRowWithError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							' Builds one message entry from the ProductID and the error text taken
							' from its first asterisk onward.
							Dim rowData As String = $"{Fields.Grid_Columns.ProductID.ColumnName}: {productID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"))}{vbCrLf}"
							myRowsFailedToPickUp.Add(rowData)
						Else
							' Assigning ItemArray copies values by column position, so the error
							' row's columns must line up with gridData including the five added
							' columns.
							Dim gridRowIndex = gridData.Rows.IndexOf(existingGridRow(0))
							gridData.Rows(gridRowIndex).ItemArray = serverRowWithError.ItemArray
						End If
					Else
						' Error rows without a ProductID cannot be matched, so they are inserted
						' at the top and are never counted as failed pick-ups.
						Dim newGridRow As DataRow = gridData.NewRow
						newGridRow.ItemArray = serverRowWithError.ItemArray
						gridData.Rows.InsertAt(newGridRow, 0)
					End If
				Next
				If (myRowsFailedToPickUp.Count > 0) Then
					MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, myRowsFailedToPickUp.ToArray)}", False)
				End If
				' Shows the error-button column while at least one error row made it onto the
				' grid; for example 3 error rows with 1 failed pick-up gives 3 > 1 and Read, while
				' 2 rows both failed gives Hidden.
				If (.Grid.ErrorData.Rows.Count > myRowsFailedToPickUp.Count) Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
				End If
				' The grid stays marked as changed whenever error rows were merged in, so the
				' merged values are still treated as pending.
				.Grid.IsDirty = True
			Else
				' With no error rows there is nothing to show in the error-button column and the
				' fresh data counts as unchanged.
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
				.Grid.IsDirty = False
			End If

			' Cleared after merging so a later refresh does not merge the same error rows again.
			.Grid.ErrorData = Nothing
			.Grid.RefreshGrid(gridData, Nothing)
			.Grid.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

	''' <summary>
	''' Loads each filter list and sets filter values, with handlers held off, then enables or hides
	''' the filter button from the resulting filter state.
	''' </summary>
	Public Sub RefreshMainFilters()
		With _cfg.Fields

			' While suppressed, setting values and initialising combo boxes below does not fire
			' their change handlers part-way through the load.
			Settings.WFSV.IsSuppressEvents = True
			Try

			' [CS_Modified_Field][Reset]
			If Not _cfg.IsInitialised Then
				.DBSearchTextFilterTextBox.Value = Nothing
				.LocationIDFilterComboBox.SelectedValue = Nothing
				.ProductTypeIDFilterComboBox.SelectedValue = Nothing
				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductTagIDFilterComboBox.SelectedValue = Nothing

				.IsOrganicFilterCheckBox.IsChecked = False
				.IsBiodynamicFilterCheckBox.IsChecked = False
				.IsFineWineFilterCheckBox.IsChecked = False
				.IsSparklingFilterCheckBox.IsChecked = False
				.IsVegetarianFilterCheckBox.IsChecked = False
				.IsVeganFilterCheckBox.IsChecked = False
				.ProductID = Nothing
				.ProducerIDFilterComboBox.SelectedValue = Nothing
				.RegionIDFilterComboBox.SelectedValue = Nothing
				.SupplierID = Nothing
				.IsAgencyFilterCheckBox.IsChecked = False
				.IsVindiesFilterCheckBox.IsChecked = False
				.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
				.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
				.ProductVarietyIDFilterComboBox.SelectedValue = Nothing
				.ColourIDFilterComboBox.SelectedValue = Nothing
				.HasStockFilterCheckBox.IsChecked = False
				.IsActiveFilterCheckBox.IsChecked = False
			End If

			'Location
			FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, True, False, True, False, False)
			If (FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
			End If
			.LocationIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.LocationID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID,
				QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
			' A spawn call that supplies values preselects its location; this must follow
			' Initialize so the value exists in the list just loaded.
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue) Then
					.LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
				End If
			End If

			'Product Type
			FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
			If (FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
			End If

			.ProductTypeIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID,
				QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

			' Common Product Filters
			FILTER_PANEL_DATA.ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get()
			If (FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False)
			End If

			.ProductTagIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID,
				QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)
			' Without spawn values each flag filter is left unchecked, while a spawn call keeps
			' whatever the earlier reset set.
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsOrganicFilterCheckBox.IsChecked = False
				End If
			End If

			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsBiodynamicFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsFineWineFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsSparklingFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsVegetarianFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsVeganFilterCheckBox.IsChecked = False
				End If
			End If
			FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
			If (FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
			End If
			.ProducerIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERID,
				QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)


			' get region dataset
			FILTER_PANEL_DATA.RegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
			If (FILTER_PANEL_DATA.RegionID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.RegionID_CACHEITEM, False, False)
			End If
			.RegionIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.RegionID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID,
				QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)

			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsAgencyFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsVindiesFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
				End If
			End If

			'Variety ID
			FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
			If (FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM, False, False)
			End If
			.ProductVarietyIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID,
				QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)

			' Colour
			FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get()
			If (FILTER_PANEL_DATA.ColourID_CACHEITEM.Success = False) Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
			End If
			.ColourIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.ColourID_CACHEITEM.Data,
				QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID,
				QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)
			' Default for a plain open: only in-stock and active rows are shown, both turned on
			' here after the reset cleared them.
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.HasStockFilterCheckBox.IsChecked = True
				End If
			End If
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue = False) Then
					.IsActiveFilterCheckBox.IsChecked = True
				End If
			End If


			' The category list depends on the chosen product type; with none chosen the category
			' is cleared and its control drops to Read, so no stale category can remain selected.
			If (.ProductTypeIDFilterComboBox.SelectedValue) IsNot Nothing Then
				'INFO: to bind to properties where the ID is different, make sure the Id_DataPropertyName accounts for it
				FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
				If (FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success = False) Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
				End If
				.ProductCategoryIDFilterComboBox.Initialize(
					FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data,
					QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID,
					QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal
			Else
				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Read
			End If

			' Checked after the category step on purpose: when that step cleared the category, the
			' sub-category is cleared and set to Read as well.
			If (.ProductCategoryIDFilterComboBox.SelectedValue) IsNot Nothing Then
				'INFO: to bind to properties where the ID is different, make sure the Id_DataPropertyName accounts for it
				FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
				If (FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success = False) Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
				End If
				.ProductSubCategoryIDFilterComboBox.Initialize(
					FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data,
					QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID,
					QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal
			Else
				.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Read
			End If

			' A spawn call's product is applied here, before the display-value lookups below,
			' which read ProductID.
			If (_cfg.IsInitialised = False) Then '[Dynamic_API_SpawnCall_DefaultValue]
				If (_cfg.SpawnParameters.HasSpawnCallValue) Then
					.ProductID = _cfg.SpawnParameters.ProductID
				End If
			End If

			'Grid Search
			ProductIDFilterSelector_SetDisplayValue()
			SupplierIDFilterSelector_SetDisplayValue()
			Finally
			' Events are released after every filter value and list is in place, or when a load fails.
			Settings.WFSV.IsSuppressEvents = False
			End Try

			' The filter button is enabled only when Filters_IsValid returns True and hidden
			' otherwise; this runs after events are released.
			If (_cfg.DataBinder.Filters_IsValid) Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If

		End With
	End Sub

	''' <summary>
	''' Returns exactly what Filters_IsSelected returns.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		With _cfg.Fields
			If (Filters_IsSelected() = False) Then
				Return False
			End If
			Return True
		End With
	End Function

	''' <summary>
	''' Shows the product's full name for the stored ProductID, taken from the first search row; no
	''' ID or an empty result leaves the selector blank.
	''' </summary>
	Public Sub ProductIDFilterSelector_SetDisplayValue()
		With _cfg.Fields
			If (.ProductID IsNot Nothing) Then
				Dim ProductID_CACHEITEM As QUAVIRA.Common.DAL.Silos.Product_Search.API = RENNONOR.DataLayer.Product_Search
				' Searches by ProductID alone; the other search arguments are passed as Nothing or
				' False.
				Dim ProductDt As DataTable = ProductID_CACHEITEM.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False).Data
				If (QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(ProductDt)) Then
					.ProductIDFilterSelector.Value = ProductDt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
				Else
					.ProductIDFilterSelector.Value = Nothing
				End If
			Else
				.ProductIDFilterSelector.Value = Nothing
			End If
		End With
	End Sub

	''' <summary>
	''' Shows the supplier name for the stored SupplierID from the first search row; no ID or no
	''' rows leaves the selector blank.
	''' </summary>
	Public Sub SupplierIDFilterSelector_SetDisplayValue()
		With _cfg.Fields
			If (.SupplierID IsNot Nothing) Then
				Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
				' A failed supplier search throws rather than showing a blank name.
				If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
				Dim SupplierDt As DataTable = searchResult.Data
				If (QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(SupplierDt)) Then
					.SupplierIDFilterSelector.Value = SupplierDt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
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
