' Drives a product price list screen: it fills the filter panel, loads the filtered price rows
' into an editable grid, and writes deletions and edits back through the data layer.
' RefreshMainFilters populates the filter combos and selectors, resetting them and applying spawn
' values on the first pass, and Filters_IsValid decides whether the filter button is enabled.
' Refresh_Grid then fetches rows using the current filter values. Grid_Save deletes flagged rows
' and saves changed ones, copying each failed row with its error text into Grid.ErrorData, and the
' next Refresh_Grid merges those rows back into the fresh data and clears ErrorData. All state is
' reached through the Configuration given to the constructor, and any failed data-layer read
' raises ScreenDataException.
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Main.DAL
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports System.Data
Imports System.Linq
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base
Imports QUAVIRA.Common.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace ProductPrice.List

Partial Public Class DataBinder

#Region " ATTRIBUTES "

    ''' <summary>
    ''' Source of every control and value used here: Fields for the filter and grid controls,
    ''' IsInitialised to tell the first refresh from later ones, and SpawnParameters for values
    ''' passed in when the screen was opened.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " PROPERTIES "

  ''' <summary>
  ''' Kept apart from Grid.IsDirty, which is the flag Refresh_Grid sets and Grid_Save checks.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region " CONSTRUCTOR "

  Public Sub New(configuration As ProductPrice.List.Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region " METHODS (FilterPanel - Refresh) "

  ''' <summary>
  ''' Fetches the price rows for the current filters, adds the bookkeeping columns the grid edits
  ''' rely on, and merges back any rows that failed in the last Grid_Save before showing the result.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields

      'set combo datasources 
      RefreshGridCombos_Grid()

      RefreshGridCombos_Grid()
      ' Arguments are positional and must stay in the order of the Get parameter list. ProductID
      ' and FilterSupplierID come from properties set through the selectors, not from visible
      ' combo values.
      Grid_DATA.CacheItem = RENNONOR.DataLayer.ProductPrice_List.Get(
        .DBSearchTextFilterTextBox.Value,
        .ClientTypeIDFilterComboBox.SelectedValue,
        .IsAgencyFilterCheckBox.IsChecked.Value,
        .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value,
        .IsBiodynamicFilterCheckBox.IsChecked.Value,
        .IsFineWineFilterCheckBox.IsChecked.Value,
        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
        .IsOrganicFilterCheckBox.IsChecked.Value,
        .IsSparklingFilterCheckBox.IsChecked.Value,
        .IsVeganFilterCheckBox.IsChecked.Value,
        .IsVegetarianFilterCheckBox.IsChecked.Value,
        .IsVindiesFilterCheckBox.IsChecked.Value,
        .ProducerIDFilterComboBox.SelectedValue,
        .ProductCategoryIDFilterComboBox.SelectedValue,
        .ProductID,
        .ProductSubCategoryIDFilterComboBox.SelectedValue,
        .ProductTypeIDFilterComboBox.SelectedValue,
        .StockTypeIDFilterComboBox.SelectedValue,
        .FilterSupplierID,
        .MaxProductStrengthFilterTextBox.Value,
        .MinProductStrengthFilterTextBox.Value)

      ' Stops before Data is touched, so a failed read never reaches the grid.
      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

      ' This runtime permission only takes effect when ApplyPermissionType runs at the end, after
      ' the grid has been refilled.
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

      'Prepare the grid for manipulation
      Dim data = Grid_DATA.CacheItem.Data

      'Add columns required for cell manipulation
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = True})
      ' Adding a column with a DefaultValue also fills it into rows already in the table, so every
      ' fetched row starts valid, not deleted, unchanged and without an error.
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName,
                                      GetType(String)) With {.DefaultValue = ""})

      ' ErrorData is only non-empty after a Grid_Save that had failures, and it holds copies of
      ' the failed rows with their error flag and text set.
      If .Grid.ErrorData IsNot Nothing Then
        Dim errorStrings = New List(Of String)

        For Each errorRow As DataRow In .Grid.ErrorData.Rows
          ' Default value if the Identities are null
          ' This happens when you Import a ProductID from the import screen.
          Dim productPriceID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductPriceID.ColumnName)

          ' A row with an ID is matched against the freshly fetched data. A row without one can
          ' never match, so it is added as a new row instead.
          If productPriceID.HasValue Then
            ' Pull out the original rows by ID, only one of this row should exist
            Dim originalRows = (From row As DataRow In data.Rows
                               Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductPriceID.ColumnName) = productPriceID
                               Select row)

            'The related row is no longer available on the grid
            If originalRows.Any = False Then
              ' Row whose record is gone from the new results: the ID and the error text from its
              ' first "*" onwards are gathered for the message shown after the loop.
              Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Add the identifier and error message to a list
              errorStrings.Add($"{Fields.Grid_Columns.ProductPriceID.ColumnName}: {productPriceID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*")) + vbNewLine, "")}")
            Else
              ' Replace the values of the Original row with the error row
              Dim originalRowIndex As Integer = data.Rows.IndexOf(originalRows.ElementAtOrDefault(0))
              ' Whole-row copy, relying on ErrorData being a clone of the previous grid table with
              ' the same columns in the same order as data. The copied HASCHANGED and ISDELETED
              ' values let the next Grid_Save pick the row up again.
              data.Rows(originalRowIndex).ItemArray = errorRow.ItemArray
            End If
          Else
            'Add error row to new grid data
            Dim row As DataRow = data.NewRow()
            row.ItemArray = errorRow.ItemArray
            ' Inserted at position 0 so these rows show at the top of the grid.
            data.Rows.InsertAt(row, 0)
          End If
        Next

        If errorStrings.Count > 0 Then
          ' Only rows that could not be placed are reported here. Rows that were merged show their
          ' error on the grid itself.
          MessageBoxHelper.ShowOK(
            "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
            "The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf &
            "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, errorStrings.ToArray))
        End If

        ' The error button is ReadOnly when at least one error row landed on the grid. For
        ' example, 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly. With 2 error rows that
        ' are both unmatched, 2 > 2 is false, so Disabled.
        If .Grid.ErrorData.Rows.Count > errorStrings.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
        End If

        ' While error rows are shown, adding rows is blocked and the grid stays dirty, so the next
        ' save resends the failed rows.
        .Grid.IsInsertable = False
        .Grid.IsDirty = True
      Else
        ' YOU ONLY WANT TO SET ErrorButton form Visible to ReadOnly if error data exists.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
        .Grid.IsInsertable = True
        .Grid.IsDirty = False
      End If

      ' Cleared so each batch of errors is merged only once. A later refresh shows plain fetched
      ' data.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(data, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Reloads the client type, stock type and product lists behind the grid's combo columns. Each
  ''' load is checked before SetComboData, so a failure throws before any list is bound.
  ''' </summary>
  Private Sub RefreshGridCombos_Grid()
    With _cfg.Fields
      'populate the grid comboboxes
      Grid_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get()
      If Not Grid_DATA.ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ClientTypeID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.ClientTypeID, Grid_DATA.ClientTypeID_CACHEITEM?.Data)
      Grid_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
      If Not Grid_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.StockTypeID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.StockTypeID, Grid_DATA.StockTypeID_CACHEITEM?.Data)
      Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, False)
      If Not Grid_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ProductID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)
    End With
  End Sub

  ''' <summary>
  ''' Fills the filter panel lists and selectors. On the first call it also clears every filter and
  ''' applies values from the spawn call. Later calls keep the user's choices.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' Events are suppressed while values are set so that filter change handlers do not fire part
      ' way through. The Finally block turns them back on even when a ScreenDataException is
      ' thrown.
      WFSV.IsSuppressEvents = True
      Try
      ' Only on the first pass: after initialisation a refresh must not wipe filters the user has
      ' chosen.
      If Not _cfg.IsInitialised Then
        'reset values
        .DBSearchTextFilterTextBox.Value = Nothing
        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
        .StockTypeIDFilterComboBox.SelectedValue = Nothing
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
        .FilterSupplierID = Nothing
        .IsAgencyFilterCheckBox.IsChecked = False
        .IsVindiesFilterCheckBox.IsChecked = False
        .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        .ProductID = Nothing
        .MinProductStrengthFilterTextBox.Value = Nothing
        .MaxProductStrengthFilterTextBox.Value = Nothing
      End If

      'populate the ddls
      FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get()
      If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM)
      .ClientTypeIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data,
        QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID,
        QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)
      If Not _cfg.IsInitialised Then
        ' Spawn values are set only after the combo has been initialised with its list, and only
        ' on the first pass.
        If _cfg.SpawnParameters.HasSpawnCallValue Then .ClientTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientTypeID
      End If
      FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
      If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM)
      .StockTypeIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data,
        StockType.Fields.STOCKTYPEID,
        StockType.Fields.STOCKTYPENAME)
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then .StockTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockTypeID
      End If
      FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
      If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
      .ProductTypeIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data,
        ProductType_SimpleList.Fields.PRODUCTTYPEID,
        ProductType_SimpleList.Fields.PRODUCTTYPENAME)

      'set singles
      If Not _cfg.IsInitialised Then
        ' Checkbox defaults apply only when not spawned and not yet initialised. A spawned screen
        ' keeps whatever the checkboxes already hold.
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsOrganicFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsBiodynamicFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsFineWineFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsSparklingFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsVegetarianFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsVeganFilterCheckBox.IsChecked = False
        End If
      End If

      FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get()
      If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
      .ProducerIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data,
        Producer_List.Fields.PRODUCERID,
        Producer_List.Fields.PRODUCERNAME)

      'set singles

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsAgencyFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsVindiesFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      'Set cascading ddls
      If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
        ' Cascade: categories are loaded only for the chosen product type. With no type selected,
        ' the category is cleared and made read-only. That in turn leaves the category empty, so
        ' the subcategory below is also cleared and made read-only.
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
        .ProductCategoryIDFilterComboBox.Initialize(
          FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data,
          QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID,
          QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
      End If
      If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
        ' The subcategory list is filtered only by the selected category. The second argument is
        ' passed as Nothing.
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(
          .ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
        .ProductSubCategoryIDFilterComboBox.Initialize(
          FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data,
          QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID,
          QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
      End If

      'set singles
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          ' Only ProductID is taken from the spawn parameters here. FilterSupplierID keeps the
          ' Nothing set by the first-pass reset.
          .ProductID = _cfg.SpawnParameters.ProductID
        End If
      End If
      ' Display text is looked up after ProductID may have been set from the spawn parameters, so
      ' the selector shows the matching name.
      FilterSupplierIDFilterSelector_SetDisplayValue()
      ProductIDFilterSelector_SetDisplayValue()
      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Checked after events are re-enabled, so the button state reflects the final filter values.
      If _cfg.DataBinder.Filters_IsValid() Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
    End With
  End Sub

#End Region

#Region " FILTER PANEL METHODS "

  ''' <summary>
  ''' Empty strength boxes pass. A filled box must lie within that box's own MinValue..MaxValue. For
  ''' example, with bounds 0 to 100, a Min of 120 returns False at the second test even when Max is
  ''' empty. If all bounds pass, the result comes from Filters_IsSelected.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      If (.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso
          .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue) Then
        Return False
      ElseIf (.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso
          .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue) Then
        Return False
      ElseIf (.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso
          .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue) Then
        Return False
      ElseIf (.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso
          .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue) Then
        Return False
      ElseIf Not Filters_IsSelected() Then
        Return False
      Else
        Return True
      End If
    End With
  End Function

  ''' <summary>
  ''' Turns the stored supplier ID into a display name by searching on that ID and taking the first
  ''' row's SUPPLIERNAME. No ID, or no matching row, leaves the selector empty.
  ''' </summary>
  Public Sub FilterSupplierIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .FilterSupplierID.HasValue Then
        Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(
            Nothing, False, .FilterSupplierID)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim result = searchResult.Data
        If GeneralHelpers.IsNotEmpty(result) Then
          .FilterSupplierIDFilterSelector.Value = result.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString()
        Else
          .FilterSupplierIDFilterSelector.Value = Nothing
        End If
      Else
        .FilterSupplierIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same pattern for the product: searches by ProductID with every other criterion empty or False,
  ''' then shows the first row's PRODUCTFULLNAME, or empty when nothing matches.
  ''' </summary>
  Public Sub ProductIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ProductID.HasValue Then
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(
            Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
            False, False, False, False)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim result = searchResult.Data
        If GeneralHelpers.IsNotEmpty(result) Then
          .ProductIDFilterSelector.Value = result.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString()
        Else
          .ProductIDFilterSelector.Value = Nothing
        End If
      Else
        .ProductIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region " METHODS (LocalGrid - Save) "

  ''' <summary>
  ''' Sends grid edits to the database: deletions first, then changed rows. A row flagged both
  ''' deleted and changed is only deleted. Failures never stop the loop: each one is recorded and
  ''' the remaining rows are still processed.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    Dim row As DataRow
    With _cfg.Fields
      Try
        If .Grid.IsDirty Then
          ' Counts are reset per save, so ErrorCount and SuccessCount describe only this run.
          .Grid.ResetCounts()

          ' Rows whose ISDELETED is empty count as not deleted, because the Where treats a null
          ' Boolean? as false.
          For Each deletedRow As DataRow In
            (From dr As DataRow In .Grid.Data.AsEnumerable Where dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select dr)
            row = deletedRow
            Dim result As ProcResult = RENNONOR.DataLayer.ProductPrice.Delete(row.Field(Of Integer?)(ProductPrice_List.Fields.PRODUCTPRICEID))
            If result.Success = False Then
              ' Validation failures are only shown on the row. Other failures are also logged.
              If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
              row.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
              row.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .Grid.ErrorData Is Nothing Then
                ' The first failure creates ErrorData as an empty table with the grid's schema.
                ' That shared layout is what lets Refresh_Grid copy ItemArray values straight
                ' across.
                .Grid.ErrorData = .Grid.Data.Clone()
              End If
              ' ImportRow adds a copy, so the error flag and text set just above travel with it
              ' into ErrorData.
              .Grid.ErrorData.ImportRow(row)
              .Grid.ErrorCount += 1
            Else
              .Grid.SuccessCount += 1
            End If
          Next

          For Each changedRow As DataRow In
            (From dr As DataRow In .Grid.Data.AsEnumerable Where (dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True) Select dr)
            row = changedRow
            ' ProductPriceID is passed alongside the editable values. For a row without an ID,
            ' Save receives Nothing in that position.
            Dim result As ProcResult = RENNONOR.DataLayer.ProductPrice.Save(
              row.Field(Of Integer?)(ProductPrice_List.Fields.CLIENTTYPEID),
              row.Field(Of Integer?)(ProductPrice_List.Fields.PRODUCTID),
              row.Field(Of Integer?)(ProductPrice_List.Fields.STOCKTYPEID),
              row.Field(Of Decimal?)(ProductPrice_List.Fields.ITEMPRICE),
              row.Field(Of Integer?)(ProductPrice_List.Fields.PRODUCTPRICEID))
            If result.Success = False Then
              If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
              row.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
              row.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .Grid.ErrorData Is Nothing Then
                .Grid.ErrorData = .Grid.Data.Clone()
              End If
              .Grid.ErrorData.ImportRow(row)
              .Grid.ErrorCount += 1
            Else
              .Grid.SuccessCount += 1
            End If
          Next
        End If
        ' The result comes from the grid's own success state after both passes. When the grid was
        ' not dirty, no save calls are made.
        Return .Grid.IsSuccess
      Finally

      End Try
    End With
  End Function

#End Region

End Class

End Namespace
