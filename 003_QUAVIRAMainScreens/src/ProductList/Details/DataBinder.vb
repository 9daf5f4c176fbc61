' Keeps a product list screen in step with its data layer, using the controls and state that hang
' off the shared configuration object. RefreshMainFilters resets the filter panel on first load
' and loads its combo sources. It also chains product type, category and subcategory, and shows or
' hides the filter button. Refresh_Grid and Refresh_Product_LabelGrid reload their grids, add
' bookkeeping columns and fold back in the rows that failed to save. Grid_Save sends changed rows
' to DBUserProduct_Add and copies each failure into the grid's ErrorData, which the next
' Refresh_Grid merges back and then clears.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.My.Resources


Namespace ProductList.Details


Partial Public Class DataBinder


  ' VARIABLES

  Private ReadOnly _cfg As Configuration

#Region " Properties "

  Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

  ''' <summary>
  ''' Every method reads its controls, flags and spawn parameters through this configuration, so it
  ''' must be supplied before any refresh or save is called.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region


#Region " MAIN GRID "

  ''' <summary>
  ''' Queries the product list with the current value of every filter control, so whatever
  ''' RefreshMainFilters left in those controls decides which rows come back. It then adds the
  ''' bookkeeping columns, merges any pending ErrorData rows, rebinds the grid and applies its
  ''' permissions.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      ' Load the grid data
      Grid_DATA.CacheItem = RENNONOR.DataLayer.Product_List.Get(.AddedDateFromFilterDatePicker.Value, .DBSearchTextFilterTextBox.Value, .ColourIDFilterComboBox.SelectedValue, .ExciseCodeIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsOrganicFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductTagIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductVarietyIDFilterComboBox.SelectedValue, .SearchRegionIDFilterComboBox.SelectedValue, .SupplierID, .VintageFilterTextBox.Value, .IsAgencyFilterCheckBox.IsChecked.Value, .IsPendingFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsWebAlwaysFilterCheckBox.IsChecked.Value, .IsWebIfStockFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .IsWebBondedFilterCheckBox.IsChecked.Value, .IsWebDutyPaidFilterCheckBox.IsChecked.Value, .IsUserProductFilterCheckBox.IsChecked.Value, .MaxProductStrengthFilterTextBox.Value, .MinProductStrengthFilterTextBox.Value)
      ' Screen Data Exception on Fail
      If (Not (Grid_DATA.CacheItem.Success)) Then
        ' The throw happens before ErrorData is cleared further down, so pending save errors
        ' survive a failed load and are merged on the next successful refresh.
        Throw (New ScreenDataException(Grid_DATA.CacheItem, False, False))
      End If

      ' Only the runtime permission is set here; it takes effect through ApplyPermissionType after
      ' the grid has been rebound.
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

      Dim dt = Grid_DATA.CacheItem.Data
      ' The five extra columns take their defaults on every fetched row (valid, not deleted,
      ' unchanged, no error, empty text). Their order matters: ErrorData is a clone of the bound
      ' table, and rows are copied back by ItemArray position, so the layouts must line up.
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Handle Failed Grid Items
      If (.Grid.ErrorData IsNot Nothing) Then

        ' Collects a description of each failed row that can no longer be placed on the grid
        ' because its product is absent from the fresh data.
        Dim invalidValues As New List(Of String)

        For Each row As DataRow In .Grid.ErrorData.Rows

          ' Find out which row failed
          Dim productID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)

          ' A failed row with ProductID 42 that is still in the fresh data gets its whole
          ' ItemArray overwritten. That includes the unsaved edits, ErrorFlag True and the error
          ' text, so the user sees both the pending change and the reason it failed.
          If (productID.HasValue) Then
            ' If we have a non-null key, it was an update
            Dim existingRows = From existingRow As DataRow In dt.Rows
                               Where existingRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = productID
                               Select existingRow

            ' When no fetched row has the key, the failed row is not added; it is only reported in
            ' the message box below.
            If (Not (existingRows.Any)) Then
              Dim errorMessage As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Keeps the error text from its first asterisk onward, so the stored error text is
              ' expected to contain one.
              invalidValues.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {productID}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*")) & vbNewLine}")
              Continue For
            Else
              ' Only the first matching row is overwritten; any later rows with the same ProductID
              ' keep their fetched values.
              dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
            End If
          Else
            ' If we have a null key, it was an insert
            Dim dr = dt.NewRow()
            dr.ItemArray = row.ItemArray
            dt.Rows.InsertAt(dr, 0)
          End If

        Next

        If (invalidValues.Count > 0) Then
          ' Shown once, listing every unmatched row together, rather than once per row.
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, invalidValues.ToArray)}", False)
        End If

        ' The error button is visible only if at least one failed row reached the grid. With 3
        ' error rows of which 3 were unmatched, 3 > 3 is false and the button stays hidden. With 1
        ' unmatched, 3 > 1 and it shows read-only.
        If (.Grid.ErrorData.Rows.Count > invalidValues.Count) Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Readonly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NotVisibleAndNotUpdatable
        End If

        ' Merged rows still carry HASCHANGED True from the failed save, so marking the grid dirty
        ' lets the next Grid_Save resubmit them.
        .Grid.IsDirty = True

      Else

        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NotVisibleAndNotUpdatable
        .Grid.IsDirty = False

      End If

      ' Cleared so the same failures are not merged twice; Grid_Save creates a new clone on its
      ' next failure.
      .Grid.ErrorData = Nothing

      ' Refresh the grid here
      .Grid.RefreshGrid(dt, Nothing)

      .Grid.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

#End Region

#Region " Product_LabelGrid "

  ''' <summary>
  ''' Follows the same steps as Refresh_Grid for the label grid. It fetches the label list with no
  ''' filter arguments and uses its own column set, still keyed by ProductID, to merge and report
  ''' failed rows.
  ''' </summary>
  Public Sub Refresh_Product_LabelGrid()
    With _cfg.Fields
      ' Load the grid data
      Product_LabelGrid_DATA.CacheItem = RENNONOR.DataLayer.Product_LabelList.Get()
      ' Screen Data Exception on Fail
      If (Not (Product_LabelGrid_DATA.CacheItem.Success)) Then
        ' As in Refresh_Grid, this throw leaves the label grid's ErrorData in place for the next
        ' refresh.
        Throw (New ScreenDataException(Product_LabelGrid_DATA.CacheItem, False, False))
      End If

      .Product_LabelGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

      Dim dt = Product_LabelGrid_DATA.CacheItem.Data
      dt.Columns.Add(New DataColumn(Fields.Product_LabelGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dt.Columns.Add(New DataColumn(Fields.Product_LabelGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Product_LabelGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Product_LabelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Product_LabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Handle Failed Grid Items
      If (.Product_LabelGrid.ErrorData IsNot Nothing) Then

        Dim invalidValues As New List(Of String)

        For Each row As DataRow In .Product_LabelGrid.ErrorData.Rows

          ' Find out which row failed
          Dim productID As Integer? = row.Field(Of Integer?)(Fields.Product_LabelGrid_Columns.ProductID.ColumnName)

          If (productID.HasValue) Then
            ' If we have a non-null key, it was an update
            Dim existingRows = From existingRow As DataRow In dt.Rows
                               Where existingRow.Field(Of Integer?)(Fields.Product_LabelGrid_Columns.ProductID.ColumnName) = productID
                               Select existingRow

            If (Not (existingRows.Any)) Then
              Dim errorMessage As String = row.Field(Of String)(Fields.Product_LabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
              invalidValues.Add($"{Fields.Product_LabelGrid_Columns.ProductID.ColumnName}: {productID}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*")) & vbNewLine}")
              Continue For
            Else
              dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
            End If
          Else
            ' If we have a null key, it was an insert
            Dim dr = dt.NewRow()
            dr.ItemArray = row.ItemArray
            dt.Rows.InsertAt(dr, 0)
          End If

        Next

        If (invalidValues.Count > 0) Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, invalidValues.ToArray)}", False)
        End If

        ' Same rule as the main grid: the error button shows only when more failed rows exist than
        ' were left unmatched.
        If (.Product_LabelGrid.ErrorData.Rows.Count > invalidValues.Count) Then
          Fields.Product_LabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Readonly
        Else
          Fields.Product_LabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NotVisibleAndNotUpdatable
        End If

        .Product_LabelGrid.IsDirty = True

      Else

        Fields.Product_LabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NotVisibleAndNotUpdatable
        .Product_LabelGrid.IsDirty = False

      End If

      ' Clearing ErrorData after the merge keeps the same failed rows from being merged again on a
      ' later refresh.
      .Product_LabelGrid.ErrorData = Nothing

      ' Refresh the grid here
      .Product_LabelGrid.RefreshGrid(dt, Nothing)

      .Product_LabelGrid.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

#End Region

#Region " FILTERS PANEL "

  ''' <summary>
  ''' Fills and resets the filter panel while the suppress flag is held True. The Finally restores
  ''' the flag even when a data load throws. Validity is checked only after the flag is released,
  ''' and it decides whether the filter button is shown.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      Try

      ' Filters
      If (Not (_cfg.IsInitialised)) Then

        .DBSearchTextFilterTextBox.Value = Nothing
        .IsUserProductFilterCheckBox.IsChecked = False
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
        .MinProductStrengthFilterTextBox.Value = Nothing
        .MaxProductStrengthFilterTextBox.Value = Nothing
        .ExciseCodeIDFilterComboBox.SelectedValue = Nothing
        .AddedDateFromFilterDatePicker.Value = Nothing
        .IsPendingFilterCheckBox.IsChecked = False
        .IsWebAlwaysFilterCheckBox.IsChecked = False
        .IsWebIfStockFilterCheckBox.IsChecked = False
        .IsWebBondedFilterCheckBox.IsChecked = False
        .IsWebDutyPaidFilterCheckBox.IsChecked = False
        .IsActiveFilterCheckBox.IsChecked = False

      End If

      ' These guarded assignments repeat the False already set by the reset block. Among them,
      ' only IsActiveFilterCheckBox further down ends up with a different value.
      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsUserProductFilterCheckBox.IsChecked = False
        End If
      End If

      ' The product type source is reloaded on every call, not just the first; a failed load
      ' throws and stops the rest of the panel from loading.
      FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
      If (Not (FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False))
      End If

      ' Binds the fetched table to the combo, with the ID field as value and the name field as
      ' display text.
      .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsOrganicFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsBiodynamicFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsFineWineFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsSparklingFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsVegetarianFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsVeganFilterCheckBox.IsChecked = False
        End If
      End If

      ' Producer, region, tag, variety, colour and excise code sources are loaded the same way.
      ' Any failure throws before later combos are initialised.
      FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
      If (Not (FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False))
      End If

      .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

      FILTER_PANEL_DATA.SearchRegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
      If (Not (FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM, False, False))
      End If

      .SearchRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsAgencyFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      FILTER_PANEL_DATA.ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get()
      If (Not (FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False))
      End If

      .ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)

      FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
      If (Not (FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM, False, False))
      End If

      .ProductVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)

      FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get()
      If (Not (FILTER_PANEL_DATA.ColourID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False))
      End If

      .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)

      FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM = RENNONOR.DataLayer.ExciseCode.Get()
      If (Not (FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM.Success)) Then
        Throw (New ScreenDataException(FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM, False, False))
      End If

      .ExciseCodeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODEID, QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODE)

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsPendingFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsWebAlwaysFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsWebIfStockFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsWebBondedFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          .IsWebDutyPaidFilterCheckBox.IsChecked = False
        End If
      End If

      If (Not (_cfg.IsInitialised)) Then
        If (Not (_cfg.SpawnParameters.HasSpawnCallValue)) Then
          ' On a first load without a spawn call value, the active filter ends up checked. On a
          ' first load with a spawn call value, it stays False from the reset block.
          .IsActiveFilterCheckBox.IsChecked = True
        End If
      End If

      ' Categories are fetched only for the selected product type. With no type selected, the
      ' category is cleared and made read-only, which then also empties and locks the subcategory
      ' below.
      If (.ProductTypeIDFilterComboBox.SelectedValue.HasValue) Then
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
        If (Not (FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success)) Then
          Throw (New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False))
        End If

        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
      Else
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly
      End If

      ' Must run after the category block, because it tests the category value that block may just
      ' have cleared. On a first load both end up empty and read-only.
      If (.ProductCategoryIDFilterComboBox.SelectedValue.HasValue) Then
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
        If (Not (FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success)) Then
          Throw (New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False))
        End If

        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
      Else
        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly
      End If

      ' Resolving the supplier name inside the Try keeps its assignment under the same event
      ' suppression as the other filter values.
      SupplierIDFilterSelector_SetDisplayValue()

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' The button is hidden, not just disabled, while any filter is out of range or
      ' Filters_IsSelected returns False.
      If (_cfg.DataBinder.Filters_IsValid()) Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisibleAndNotUpdatable
      End If

    End With
  End Sub

  ''' <summary>
  ''' Returns False as soon as any filter fails. Vintage and both strength boxes are range-checked
  ''' only when they hold a value. The added-date picker is compared against its limits
  ''' unconditionally, and the last rule is delegated to Filters_IsSelected.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields

      If (Not (.VintageFilterTextBox.Value Is Nothing)) Then
        ' For example, a vintage below the box's own MinValue, or above its MaxValue, makes the
        ' whole filter set invalid.
        If (.VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue) Then Return False
        If (.VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue) Then Return False
      End If

      If (Not (.MinProductStrengthFilterTextBox.Value Is Nothing)) Then
        If (.MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue) Then Return False
        If (.MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue) Then Return False
      End If

      If (Not (.MaxProductStrengthFilterTextBox.Value Is Nothing)) Then
        If (.MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue) Then Return False
        If (.MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue) Then Return False
      End If

      If (.AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue) Then Return False
      If (.AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue) Then Return False

      ' Even fully in-range filters are rejected unless Filters_IsSelected also returns True.
      If (Not Filters_IsSelected()) Then Return False

    End With

    Return True

  End Function

  ''' <summary>
  ''' Turns the stored SupplierID into the supplier name shown in the selector. It looks the ID up
  ''' through Supplier_Search and takes the first row's name. A missing ID or an empty result clears
  ''' the display, and a failed lookup throws ScreenDataException.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_SetDisplayValue()

    With _cfg.Fields

      If (.SupplierID.HasValue) Then

        Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data

        If (GeneralHelpers.IsNotEmpty(dt)) Then

          ' Only the first returned row is used, even if the search returns several.
          .SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString()

        Else

          .SupplierIDFilterSelector.Value = Nothing

        End If

      Else
        .SupplierIDFilterSelector.Value = Nothing
      End If

    End With

  End Sub

#End Region


#Region " SAVE DATA "


#Region " MAIN GRID "

  ''' <summary>
  ''' Does nothing when the grid is not dirty and just returns the current IsSuccess. Otherwise it
  ''' resets the counts and sends every changed, undeleted row to DBUserProduct_Add, one call per
  ''' row. Failures are flagged on the row and copied into ErrorData, which Refresh_Grid later
  ''' merges back.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    With _cfg.Fields
      If (.Grid.IsDirty) Then

        .Grid.ResetCounts()

        ' A row is sent only when HASCHANGED is True and ISDELETED is False. A null in either flag
        ' makes the condition not True, so that row is skipped, and rows marked deleted are never
        ' sent here.
        For Each changedRow As DataRow In (From changedDataRow In .Grid.Data.AsEnumerable
                                           Where changedDataRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) =
                                           True And changedDataRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) =
                                           False
                                           Select changedDataRow)

          ' Drop the result into a variable
          Dim r As ProcResult = RENNONOR.DataLayer.DBUserProduct_Add.Execute(changedRow.Field(Of Integer?)(Product_List.Fields.PRODUCTID), changedRow.Field(Of Boolean?)(Product_List.Fields.ISUSERPRODUCT).GetValueOrDefault())
          ' Handle errors
          If (Not (r.Success)) Then
            ' Only non-validation failures are logged; validation failures are reported on the row
            ' alone.
            If (r.IsNotValidation) Then
              MainForm.LogScreenProcResultError(r)
            End If

            ' The error text and flag are written onto the live grid row, and the copy imported
            ' below carries them into ErrorData.
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, (r.UserErrorMessage(Nothing, Nothing)))
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            ' DataTable.Clone copies only the schema, so ErrorData starts empty with the grid's
            ' columns. It is created at the first failure and reused for later ones in the same
            ' save.
            If (.Grid.ErrorData Is Nothing) Then
              .Grid.ErrorData = .Grid.Data.Clone()
            End If

            .Grid.ErrorData.ImportRow(changedRow)
            ' Success and error counts were reset at the start of this save, so they describe only
            ' this pass.
            .Grid.ErrorCount += 1
          Else
            .Grid.SuccessCount += 1
          End If
        Next
      End If

      ' Returned whether or not any rows were sent, so a clean grid reports whatever the grid's
      ' IsSuccess currently holds.
      Return .Grid.IsSuccess

    End With
  End Function


#End Region


#End Region

End Class


End Namespace
