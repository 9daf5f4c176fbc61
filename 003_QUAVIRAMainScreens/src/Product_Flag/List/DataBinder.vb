' Drives a list screen for editing product flags: it fills the filter panel, checks the filter
' values, loads the grid and saves edited rows. RefreshMainFilters loads each lookup list into its
' filter combo box, applies default filters on a fresh start, and enables the filter button only
' when Filters_IsValid passes. Refresh_Grid queries rows using the current filter values and adds
' bookkeeping columns. Grid_Save writes each changed row and copies any failed rows into
' Grid.ErrorData. The next Refresh_Grid merges those failed rows back into the fresh data and then
' clears ErrorData, so failed edits survive exactly one reload. All methods share state through
' _cfg.Fields and the Grid_DATA and FILTER_PANEL_DATA caches of this partial class.
Option Explicit On

Namespace Product_Flag.List

    Partial Public Class DataBinder

        ''' <summary>
        ''' Screen configuration shared by every method here: the field controls, the IsInitialised
        ''' flag, the spawn parameters and a route back to this binder (RefreshMainFilters calls
        ''' _cfg.DataBinder.Filters_IsValid).
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' In the code shown, only the constructor sets this flag. Grid edits are tracked
        ''' separately on _cfg.Fields.Grid.IsDirty, which Refresh_Grid and Grid_Save use.
        ''' </summary>
        Public Property IsDirty As Boolean

        ''' <summary>
        ''' Keeps the configuration for later calls and starts the binder in a clean, not-dirty
        ''' state.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

	
	''' <summary>
	''' Reloads the grid from the data layer with the current filter values. It then re-inserts rows
	''' that failed the last save and applies permissions, in that order.
	''' </summary>
	Public Sub Refresh_Grid()
		
		With _cfg.Fields
		
			' Filter values are passed by position, so the order must match the Get signature.
			' Checkbox states go in as plain booleans. SupplierID and IsNotSelectionFilter are
			' read as stored values rather than from a control.
			Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.Get(.AddedDateFromFilterDatePicker.Value, _
			                  		.DBSearchTextFilterTextBox.Value, _
			                  		.ColourIDFilterComboBox.SelectedValue, _
			                  		.ExciseCodeIDFilterComboBox.SelectedValue, _
			                  		.HasStockFilterCheckBox.IsChecked.Value, _
			                  		.IsActiveFilterCheckBox.IsChecked.Value, _
			                  		.IsAgencyFilterCheckBox.IsChecked.Value, _
			                  		.IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, _
			                  		.IsBiodynamicFilterCheckBox.IsChecked.Value, _
			                  		.IsFineWineFilterCheckBox.IsChecked.Value, _
			                  		.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, _
			                  		.IsNotSelectionFilter, _
			                  		.IsOrganicFilterCheckBox.IsChecked.Value, _
			                  		.IsPendingFilterCheckBox.IsChecked.Value, _
			                  		.IsSparklingFilterCheckBox.IsChecked.Value, _
			                  		.IsVeganFilterCheckBox.IsChecked.Value, _
			                  		.IsVegetarianFilterCheckBox.IsChecked.Value, _
			                  		.IsVindiesFilterCheckBox.IsChecked.Value, _
			                  		.IsWebAlwaysFilterCheckBox.IsChecked.Value, _
			                  		.IsWebBondedFilterCheckBox.IsChecked.Value, _
			                  		.IsWebDutyPaidFilterCheckBox.IsChecked.Value, _
			                  		.IsWebIfStockFilterCheckBox.IsChecked.Value, _
			                  		.ProducerIDFilterComboBox.SelectedValue, _
			                  		.ProductCategoryIDFilterComboBox.SelectedValue, _
			                  		.ProductSubCategoryIDFilterComboBox.SelectedValue, _
			                  		.ProductTagIDFilterComboBox.SelectedValue, _
			                  		.ProductTypeIDFilterComboBox.SelectedValue, _
			                  		.ProductVarietyIDFilterComboBox.SelectedValue, _
			                  		.SearchRegionIDFilterComboBox.SelectedValue, _
			                  		.SupplierID, _
			                  		.VintageFilterTextBox.Value)

			' A failed query stops the refresh here, before the grid, ErrorData or permissions are
			' touched, so the screen keeps showing its previous state.
			If Not(Grid_DATA.CacheItem.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

			' Marks this pass as a refresh so that the ApplyPermissionType call at the end applies
			' refresh-time rules.
			.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Refresh

			Dim gridTable As DataTable = Grid_DATA.CacheItem.Data
			With gridTable.Columns

				' These five bookkeeping columns are added to every fetched table, so every row
				' starts valid, not deleted, unchanged, without an error and with empty error
				' text. Grid_Save filters on the changed and deleted columns, and writes to the
				' error columns on failure.
				.Add(New DataColumn(columnName:=Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = True})
				.Add(New DataColumn(columnName:=Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
				.Add(New DataColumn(columnName:=Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
				.Add(New DataColumn(columnName:=Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
				.Add(New DataColumn(columnName:=Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, dataType:=GetType(String)) With {.DefaultValue = ""})

			End With

			' ErrorData exists only after a save in which at least one row failed. Grid_Save built
			' it by cloning Grid.Data, so its columns line up with gridTable, and the ItemArray
			' copies below rely on that layout.
			If .Grid.ErrorData IsNot Nothing Then

				' We'll place them back where they were in the grid, if possible.
				Dim missedErrorRows As New List(Of String)
				' Each failed row is matched by ProductID. If a fresh row has the same ID, it is
				' overwritten. If the failed row has no ID, it is added at the top. If it has an
				' ID but no fresh match, it is reported to the user.
				For Each row As DataRow In .Grid.ErrorData.Rows

					' Field(Of Integer?) turns a DBNull ProductID into Nothing. That is how rows
					' that were never stored are told apart from existing products.
					Dim productId As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
					If Not (productId Is Nothing) Then

						Dim matchingGridRows = From gridRow As DataRow In gridTable.Rows
						                       Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = productId
						                       Select gridRow

						' The product is no longer in the filtered result, so the failed edit
						' cannot be shown. Its ID and the part of its error text starting at the
						' first "*" are saved for the message below.
						If matchingGridRows.Any = False Then
							Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							missedErrorRows.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {productId}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"))}{vbCrLf}")
						Else
							' The whole fetched row is replaced with the failed row's values,
							' including its error flag and error text, so the user sees their edit
							' and the reason it failed in place.
							gridTable.Rows(gridTable.Rows.IndexOf(matchingGridRows(0))).ItemArray = row.ItemArray
						End If

					Else

						' A new row is built from gridTable's own schema and given the failed
						' row's values. It is inserted at index 0 so unsaved new rows appear
						' first.
						Dim gridTableRow As DataRow = gridTable.NewRow()
						gridTableRow.ItemArray = row.ItemArray
						gridTable.Rows.InsertAt(gridTableRow, 0)

					End If
				Next

				' The user is told once per refresh, listing every failed row that could not be
				' placed back, rather than being interrupted row by row.
				If missedErrorRows.Count > 0 Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, missedErrorRows.ToArray)}", False)
				End If

				' The error button becomes usable only if at least one failed row made it back
				' into the grid. For example, 3 error rows with 1 missed gives 3 > 1, so Save.
				' With all 3 missed, 3 > 3 is false, so ReadOnly.
				If .Grid.ErrorData.Rows.Count > missedErrorRows.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Save
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
				End If

				' The restored failed rows still hold unsaved edits, so the grid stays dirty and
				' the next Grid_Save will try them again.
				.Grid.IsDirty = True

			Else
				' With no earlier failures there is nothing to inspect, and the freshly loaded
				' data has no pending changes.
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
				.Grid.IsDirty = False
			End If

			' ErrorData is cleared only after the merge, so the failed rows are restored once and
			' not again on later refreshes.
			.Grid.ErrorData = Nothing
			.Grid.RefreshGrid(gridTable, Nothing)

			' Applied last so that the runtime and error-button permission types set above take
			' effect together.
			.Grid.ControlPermissions.ApplyPermissionType()
		
		End With
		
	End Sub
	
	''' <summary>
	''' Prepares the filter panel. It resets filters on a fresh start, loads each lookup list, and
	''' sets up the dependent category lists in order. Finally it enables the filter button based on
	''' Filters_IsValid.
	''' </summary>
	Public Sub RefreshMainFilters()
		
		With _cfg.Fields
		
			' Events are suppressed while many filter values change at once. The Finally block
			' turns them back on even when a lookup load throws a ScreenDataException.
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			Try
			
			' Only hard-reset the filters when not initialising.
			If _cfg.IsInitialised = False Then
				
				' On a fresh start, every filter is cleared to Nothing or False. Once the screen
				' is initialised, this block is skipped and the user's current filters are kept.
				.DBSearchTextFilterTextBox.Value = Nothing
				.ProductTypeIDFilterComboBox.SelectedValue = Nothing
				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
				.IsOrganicFilterCheckBox.IsChecked = False
				.IsBiodynamicFilterCheckBox.IsChecked = False
				.IsFineWineFilterCheckBox.IsChecked = False
				.IsSparklingFilterCheckBox.IsChecked = False
				.IsVegetarianFilterCheckBox.IsChecked = False
				.IsVeganFilterCheckBox.IsChecked = False
				.ProducerIDFilterComboBox.SelectedValue = Nothing
				.SearchRegionIDFilterComboBox.SelectedValue = Nothing
				.SupplierID = Nothing
				.IsAgencyFilterCheckBox.IsChecked = False
				.IsVindiesFilterCheckBox.IsChecked = False
				.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
				.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
				.ProductTagIDFilterComboBox.SelectedValue = Nothing
				.ProductVarietyIDFilterComboBox.SelectedValue = Nothing
				.ColourIDFilterComboBox.SelectedValue = Nothing
				.VintageFilterTextBox.Value = Nothing
				.ExciseCodeIDFilterComboBox.SelectedValue = Nothing
				.AddedDateFromFilterDatePicker.Value = Nothing
				.IsPendingFilterCheckBox.IsChecked = False
				.IsWebAlwaysFilterCheckBox.IsChecked = False
				.IsWebIfStockFilterCheckBox.IsChecked = False
				.IsWebBondedFilterCheckBox.IsChecked = False
				.IsWebDutyPaidFilterCheckBox.IsChecked = False
				.HasStockFilterCheckBox.IsChecked = False
				.IsActiveFilterCheckBox.IsChecked = False
				.IsNotSelectionFilter = False
				
			End If
			
			' Each lookup list is loaded into its FILTER_PANEL_DATA cache and checked. If the load
			' failed, an exception is thrown before the combo box is filled with ID and name
			' columns.
			FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
			
			If Not(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
			.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
			
			' These blocks apply defaults only on a fresh start that is not a spawn call. A
			' spawned screen keeps whatever filter values it arrived with. Most defaults are
			' False, but has-stock, active and not-selection default to True further down.
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOrganicFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsBiodynamicFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsFineWineFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsSparklingFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVegetarianFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVeganFilterCheckBox.IsChecked = False
			End If
			
			FILTER_PANEL_DATA.ProducerID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.Get(Nothing, _
			                  		False)

			If Not(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
			.ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERID, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)
			
			FILTER_PANEL_DATA.SearchRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, _
			                  		Nothing)

			If Not(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM, False, False)
			.SearchRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)
			
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVindiesFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
			End If
			
			FILTER_PANEL_DATA.ProductTagID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.Get()
			
			If Not(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False)
			.ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)
			
			FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Get(Nothing)

			If Not(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM, False, False)
			.ProductVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)
			
			FILTER_PANEL_DATA.ColourID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.Get()
			
			If Not(FILTER_PANEL_DATA.ColourID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
			.ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)
			
			FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ExciseCode.Get()
			
			If Not(FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM, False, False)
			.ExciseCodeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODEID, QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODE)
			
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsPendingFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsWebAlwaysFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsWebIfStockFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsWebBondedFilterCheckBox.IsChecked = False
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsWebDutyPaidFilterCheckBox.IsChecked = False
			End If
			' With these three on, a plain start shows active, in-stock products, with
			' IsNotSelectionFilter also set. This is unlike the reset block above, which turns all
			' three off.
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasStockFilterCheckBox.IsChecked = True
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True
			End If
			If _cfg.IsInitialised = False Then
				' If not a SpawnCall, the screen has started, so populate default filters.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotSelectionFilter = True
			End If

			' The category list depends on the chosen product type. With no type, the category
			' selection is cleared and the combo gets the Save dependency permission instead of
			' being loaded.
			If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
				FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, _
			                  		.ProductTypeIDFilterComboBox.SelectedValue)

				If Not(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
				.ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Refresh
				
			Else
				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Save
			End If
			
			' This check runs after the category step above. Clearing the product type has already
			' cleared the category, so the sub-category is cleared too, and the dependency
			' cascades in order.
			If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
				FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, _
			                  		Nothing)

				If Not(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
				.ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Refresh
				
			Else
				.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Save
			End If
			
			' Set SupplierIDFilter
			SupplierIDFilterSelector_SetDisplayValue()

			Finally
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try
			
			' This runs after events are turned back on and uses the filter values set above.
			' Out-of-range or unselected filters leave the filter button ReadOnly.
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
			End If
		
		End With
		
	End Sub
	
	''' <summary>
	''' Returns False as soon as any check fails. An empty vintage or date is not range-checked. For
	''' example, a vintage below MinValue returns False before the date is looked at.
	''' Filters_IsSelected must also return True.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		
		With _cfg.Fields
			
			If .VintageFilterTextBox.Value IsNot Nothing Then
				
				' A non-empty vintage must lie within the control's own MinValue to MaxValue
				' range, both ends included.
				If .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then Return False
				If .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then Return False
				
			End If
			
			If .AddedDateFromFilterDatePicker.Value IsNot Nothing Then
				
				' A non-empty added-from date must lie within the picker's MinValue to MaxValue
				' range, both ends included.
				If .AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue Then Return False
				If .AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue Then Return False
				
			End If
			
			If Filters_IsSelected() = False Then Return False
			
			Return True
			
		End With
	
	End Function
	
	''' <summary>
	''' Shows the supplier's name for the stored SupplierID. Only the first row of the search result
	''' is used. An empty result or a Nothing ID clears the display value.
	''' </summary>
	Public Sub SupplierIDFilterSelector_SetDisplayValue()
		
		With _cfg.Fields
			
			If .SupplierID IsNot Nothing Then
				
				Dim searchResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(Nothing, _
			                  		False, _
			                  		.SupplierID)
				' A failed lookup throws here, so the display value is left as it was rather than
				' cleared.
				If Not(searchResult.Success) Then Throw New QUAVIRA.Common.Structures.ScreenDataException(searchResult)
				Dim supplierSearchData As DataTable = searchResult.Data
				
				' The result is checked for content before Rows(0) is read, so an ID with no
				' matching supplier clears the name instead of failing on a missing row.
				If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(supplierSearchData) Then
					.SupplierIDFilterSelector.Value = supplierSearchData.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString()
				Else
					.SupplierIDFilterSelector.Value = Nothing
				End If
				
			Else
				.SupplierIDFilterSelector.Value = Nothing
			End If
			
		End With
		
	End Sub

    ''' <summary>
    ''' Saves every row marked changed and not deleted, one call per row. It counts successes and
    ''' failures on the grid and returns the grid's IsSuccess. If the grid is not dirty, nothing is
    ''' saved and the existing result is returned.
    ''' </summary>
    Public Function Grid_Save() As Boolean

        With _cfg.Fields
            If .Grid.IsDirty Then

                ' The counts are reset first so that IsSuccess reflects only this save pass.
                .Grid.ResetCounts()

                ' Rows come from Refresh_Grid with the changed and deleted columns defaulting to
                ' False. A row is saved only when its changed flag is True and its deleted flag is
                ' False.
                For Each changedRow As DataRow In From row In .Grid.Data
				                                      Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                                          Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
				                                      Select row

					' Null flag cells are sent as False through GetValueOrDefault. ProductID stays
					' nullable, so a row that was never stored goes to Save without an ID.
					Dim result As QUAVIRA.Common.DAL.Framework.ProcResult =
						QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Flags.Save(changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISAGENCY).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISBIODYNAMIC).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISFINEWINE).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISORGANIC).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISSPARKLING).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISVEGAN).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISVEGETARIAN).GetValueOrDefault, _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISVINDIES).GetValueOrDefault, _
			                             		changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.PRODUCTID), _
			                             		changedRow.Field(Of Boolean?)(QUAVIRA.Common.DAL.Silos.Product_FlagList.Fields.ISPENDING).GetValueOrDefault)

					If Not (result.Success) Then

						' Only failures that are not validation failures are logged. Every failure
						' is still written onto the row so the user can see it.
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Product_Flag\Product_Flag.List\DataBinder.vb", "Grid_Save")
						' The user-facing error text and the error flag are stored on the row
						' itself. Refresh_Grid later finds this text and shows the part starting
						' at "*" for rows it cannot place back.
						changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
						changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						' Clone copies only the grid's schema. ErrorData is created once, on the
						' first failure of this pass, and later failures in the same pass are
						' added to it.
						If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()

						' Importing a row to a table -or- cloning a row to the same table preserves the RowState if it is changed.
						.Grid.ErrorData.ImportRow(changedRow)

						' Each failed row adds one to ErrorCount and each saved row adds one to
						' SuccessCount. Three changed rows with one failure give 2 and 1.
						.Grid.ErrorCount += 1

					Else
						.Grid.SuccessCount += 1
					End If

				Next

			End If

			Return .Grid.IsSuccess

		End With
	
	End Function

    End Class

End Namespace
