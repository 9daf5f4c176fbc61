' Loads the trading-comparison list screen. It fills the filter controls with their lookup lists
' and first-load defaults, checks that the four date filters are usable, and fetches the grid rows
' that match the current filter values. All state is reached through the shared Configuration: its
' Fields expose the filter controls and the grid, and its IsInitialised and SpawnParameters flags
' decide whether filters are reset. Refresh_Grid reads whatever the filter controls hold, so the
' values RefreshMainFilters leaves in them shape the query. Refresh_Grid also merges any error
' rows held on the grid back into the newly loaded table.
Imports Enumerations = CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine_TradingComparison.List

''' <summary>
''' Holds no data of its own beyond the configuration; every method reads and writes controls
''' reached through _cfg.Fields.
''' </summary>
Public Class DataBinder

#Region "Members"

  ''' <summary>
  ''' Shared screen configuration that supplies Fields, the IsInitialised and SpawnParameters flags,
  ''' and the DataBinder used for the validity check.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

  ''' <summary>
  ''' No method here sets this flag; Refresh_Grid updates the grid's own IsDirty instead.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Every method dereferences _cfg.Fields without a null check, so the configuration passed in
  ''' must already have its Fields set.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region "Methods"

  Public Sub Refresh_Grid()
    With _cfg.Fields
      ' Each filter control's current value is passed straight through: cleared combo boxes pass
      ' Nothing, and checkboxes pass their IsChecked value.
      GRID_DATA.CacheItem = RENNONOR.DataLayer.SalesOrderLine_TradingComparison.Get(
                      FromDate1:=.FromDate1FilterDatePicker.Value _
                      , FromDate2:=.FromDate2FilterDatePicker.Value _
                      , ToDate1:=.ToDate1FilterDatePicker.Value _
                      , ToDate2:=.ToDate2FilterDatePicker.Value _
                      , AccountManagerUID:=.AccountManagerUIDFilterComboBox.SelectedValue _
                      , ClientID:=.ClientID _
                      , ClientTypeID:=.ClientTypeIDFilterComboBox.SelectedValue _
                      , IsBiodynamic:=.IsBiodynamicFilterCheckBox.IsChecked.Value _
                      , IsFineWine:=.IsFineWineFilterCheckBox.IsChecked.Value _
                      , IsOrganic:=.IsOrganicFilterCheckBox.IsChecked.Value _
                      , IsSparkling:=.IsSparklingFilterCheckBox.IsChecked.Value _
                      , ProductCategoryID:=.ProductCategoryIDFilterComboBox.SelectedValue _
                      , ProductID:=.ProductID _
                      , ProductSubCategoryID:=.ProductSubCategoryIDFilterComboBox.SelectedValue _
                      , ProductTagID:=.ProductTagIDFilterComboBox.SelectedValue _
                      , ProductTypeID:=.ProductTypeIDFilterComboBox.SelectedValue _
                      , ProducerID:=.ProducerIDFilterComboBox.SelectedValue _
                      , FilterSaleLocationID:=.FilterSaleLocationIDFilterComboBox.SelectedValue _
                      , IsAgency:=.IsAgencyFilterCheckBox.IsChecked.Value _
                      , IsVegan:=.IsVeganFilterCheckBox.IsChecked.Value _
                      , IsVegetarian:=.IsVegetarianFilterCheckBox.IsChecked.Value _
                      , IsVindies:=.IsVindiesFilterCheckBox.IsChecked.Value _
                      , IsAgencyOrVindies:=.IsAgencyOrVindiesFilterCheckBox.IsChecked.Value _
                      , IsNotAgencyAndNotVindies:=.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value _
                      )
      ' A failed fetch stops here, before the grid, its columns or its permissions are touched, so
      ' the grid keeps showing its previous contents.
      If Not GRID_DATA.CacheItem.Success Then Throw New ScreenDataException(GRID_DATA.CacheItem)

      ' This is set before RefreshGrid binds the table, so the grid is already in Allow mode when
      ' the rows arrive.
      .Grid.ControlPermissions.RuntimePermissionType = Enumerations.PermissionType.Allow 'IMPORTANT: AddHandlers!

      Dim dt As DataTable = GRID_DATA.CacheItem.Data
      ' Five bookkeeping columns are appended after the fetched data columns. Their defaults mark
      ' every fetched row as valid, not deleted, unchanged and free of errors.
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' When the grid holds error rows, each one is matched back into the new table by ProductID,
      ' so its error state stays visible after the reload.
      If .Grid.ErrorData IsNot Nothing Then
        Dim ErrorRedificationResults As List(Of String) = New List(Of String)
        For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
          Dim ProductID As Integer? = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
          If ProductID IsNot Nothing Then
            ' A table row whose ProductID is null never matches, because comparing a null Integer?
            ' yields Nothing, which Where treats as false.
            Dim ExpectedFoundRows = From row In dt.Rows
                                    Let ctxRow As DataRow = CType(row, DataRow)
                                    Where ctxRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = ProductID
                                    Select ctxRow
            ' No current row has that product, so the error cannot be shown in place and is
            ' recorded for the message instead. The text kept runs from the first asterisk in the
            ' stored error text to its end.
            If Not ExpectedFoundRows.Any Then
              Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ErrorRedificationResults.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {ProductID}{vbNewLine}{ErrorText.Substring(ErrorText.IndexOf("*")) + vbNewLine}")
            Else
              ' Overwrites the first matching row with the error row's values by position. This
              ' relies on the error table having the same column order as dt, including the five
              ' added columns. Any later matches are left as fetched.
              dt.Rows(dt.Rows.IndexOf(ExpectedFoundRows(0))).ItemArray = ErrorRow.ItemArray
            End If

          Else
            ' An error row with no ProductID has nothing to match against, so a copy of it is
            ' inserted at the top of the table.
            Dim NewRow As DataRow = dt.NewRow
            NewRow.ItemArray = ErrorRow.ItemArray
            dt.Rows.InsertAt(NewRow, 0)
          End If
        Next
        ' A single dialog lists every unplaced error as its ProductID followed by its error text,
        ' with a line break between entries.
        If ErrorRedificationResults.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, ErrorRedificationResults.ToArray)}", False)

        ' Compares the number of error rows with the number that could not be placed. Example: 3
        ' error rows with 1 unresolved gives 3 > 1, so the error button column is locked but still
        ' shown. 2 rows that are both unresolved gives 2 > 2, which is false, so the column is
        ' hidden because no grid row carries an error.
        If .Grid.ErrorData.Rows.Count > ErrorRedificationResults.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Enumerations.PermissionType.Lock
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Enumerations.PermissionType.Hide
        End If

        ' The grid is marked dirty whenever error rows were processed, even if none of them could
        ' be placed. Without ErrorData the grid starts clean.
        .Grid.IsDirty = True
      Else

        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Enumerations.PermissionType.Hide
        .Grid.IsDirty = False
      End If
      ' Cleared so the same error rows are merged only once. The next refresh loads plain data
      ' unless ErrorData is set again.
      .Grid.ErrorData = Nothing

      ' Binding happens after all merging, so the grid receives the final row set at once.
      ' Permissions are then reapplied to pick up the runtime and error-button settings made
      ' above.
      .Grid.RefreshGrid(dt, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Resets and repopulates the filter controls, then shows or hides the filter button. Everything
  ''' up to the Finally runs with events suppressed, so setting values and loading lists does not
  ''' fire the controls' change handlers.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields

      ' The Finally sets this flag to False even when a lookup throws. It sets False rather than
      ' restoring whatever value the flag held before.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      Try

      ' Only on first load is every filter cleared so the screen starts blank; later calls keep
      ' the user's current choices.
      If Not _cfg.IsInitialised Then
        .FromDate1FilterDatePicker.Value = Nothing
        .ToDate1FilterDatePicker.Value = Nothing
        .FromDate2FilterDatePicker.Value = Nothing
        .ToDate2FilterDatePicker.Value = Nothing

        .ClientTypeIDFilterComboBox.SelectedValue = Nothing

        .ClientID = Nothing
        .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
        .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing

        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        .IsOrganicFilterCheckBox.IsChecked = False
        .IsBiodynamicFilterCheckBox.IsChecked = False
        .IsFineWineFilterCheckBox.IsChecked = False
        .IsSparklingFilterCheckBox.IsChecked = False
        .IsVegetarianFilterCheckBox.IsChecked = False
        .IsVeganFilterCheckBox.IsChecked = False
        .IsAgencyFilterCheckBox.IsChecked = False
        .IsVindiesFilterCheckBox.IsChecked = False
        .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        .ProductTagIDFilterComboBox.SelectedValue = Nothing
        .ProducerIDFilterComboBox.SelectedValue = Nothing
        .ProductID = Nothing
      End If

      ' Lookup lists are reloaded on every call, whether or not the screen is initialised. Any
      ' failed fetch throws, and the Finally still lifts event suppression.
      ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(ClientTypeID:=Nothing)
      If Not ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ClientTypeID_CACHEITEM)
      .ClientTypeIDFilterComboBox.Initialize(ClientTypeID_CACHEITEM.Data, DAL.Silos.ClientType.Fields.CLIENTTYPEID, DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

      AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(IsActive:=True)
      If Not AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(AccountManagerUID_CACHEITEM)
      .AccountManagerUIDFilterComboBox.Initialize(AccountManagerUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

      FilterSaleLocationID_CACHEITEM = RENNONOR.DataLayer.Location_CompositeList.Get
      If Not FilterSaleLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FilterSaleLocationID_CACHEITEM)
      .FilterSaleLocationIDFilterComboBox.Initialize(FilterSaleLocationID_CACHEITEM.Data, DAL.Silos.Location_CompositeList.Fields.LOCATIONID, DAL.Silos.Location_CompositeList.Fields.LOCATIONNAME)

      ' On a first load that was not started with a spawn value, the sale location defaults to -1
      ' once its list is loaded.
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since this could be null so possible an extra step is required.
          .FilterSaleLocationIDFilterComboBox.SelectedValue = -1
        End If
      End If

      ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(IsNotSelection:=False)
      If Not ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ProductTypeID_CACHEITEM)
      .ProductTypeIDFilterComboBox.Initialize(ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

      ' When there is a spawn value, these blocks leave the checkboxes as the first-load reset
      ' above already set them. Otherwise they set the same False default again.
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsOrganicFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsBiodynamicFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsFineWineFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsSparklingFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsVegetarianFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsVeganFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsAgencyFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'Since these are default check boxes they just need a default data value. Each data reload will refresh state.
          .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get
      If Not ProductTagID_CACHEITEM.Success Then Throw New ScreenDataException(ProductTagID_CACHEITEM)
      .ProductTagIDFilterComboBox.Initialize(ProductTagID_CACHEITEM.Data, DAL.Silos.ProductTag.Fields.PRODUCTTAGID, DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)

      ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(DBSearchText:=Nothing, IsActive:=False)
      If Not ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(ProducerID_CACHEITEM)
      .ProducerIDFilterComboBox.Initialize(ProducerID_CACHEITEM.Data, DAL.Silos.Producer_List.Fields.PRODUCERID, DAL.Silos.Producer_List.Fields.PRODUCERNAME)

      ' Category depends on product type: with no type chosen, the category is cleared and locked.
      ' The subcategory step below reads the category value left here, so these two blocks must
      ' stay in this order.
      If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
        ' The category list is filtered to the selected product type.
        ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(ProductCategoryID:=Nothing, ProductTypeID:=.ProductTypeIDFilterComboBox.SelectedValue)
        If Not ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(ProductCategoryID_CACHEITEM)
        .ProductCategoryIDFilterComboBox.Initialize(ProductCategoryID_CACHEITEM.Data, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Enumerations.PermissionType.Allow
      Else
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Enumerations.PermissionType.Lock
      End If

      ' The same cascade one level down: subcategories are loaded for the chosen category, or
      ' cleared and locked when there is none.
      If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
        ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(ProductCategoryID:=.ProductCategoryIDFilterComboBox.SelectedValue, ProductSubCategoryID:=Nothing)
        If Not ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(ProductSubCategoryID_CACHEITEM)
        .ProductSubCategoryIDFilterComboBox.Initialize(ProductSubCategoryID_CACHEITEM.Data, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Enumerations.PermissionType.Allow
      Else
        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Enumerations.PermissionType.Lock
      End If

      ' The selectors show names rather than IDs, so the stored ClientID and ProductID are looked
      ' up to get their display text.
      ClientIDFilterSelector_SetDisplayValue()
      ProductIDFilterSelector_SetDisplayValue()

      Finally
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try

      ' This runs after suppression is lifted. The filter button is shown only when all four dates
      ' are set and within their ranges.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Enumerations.PermissionType.Full
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Enumerations.PermissionType.Hide
      End If

    End With

  End Sub

  ''' <summary>
  ''' Sets the minimum needed to query: all four date pickers must hold a value, and each value must
  ''' lie within its picker's MinValue and MaxValue. No other filter is required, and From and To
  ''' dates are not compared with each other. Example: FromDate1 set but ToDate2 empty returns False
  ''' at the null checks.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields

      'SET RULES FOR WHAT WE CONSIDER MINIMUM FOR REFRESHING/FILTERING GRID DATA

      If (.FromDate1FilterDatePicker.Value Is Nothing) Then Return False
      If (.ToDate1FilterDatePicker.Value Is Nothing) Then Return False
      If (.FromDate2FilterDatePicker.Value Is Nothing) Then Return False
      If (.ToDate2FilterDatePicker.Value Is Nothing) Then Return False

      ' By this point all four values are known to be set, so each one is checked against its own
      ' picker's bounds.
      If (.FromDate1FilterDatePicker.Value IsNot Nothing) AndAlso (.FromDate1FilterDatePicker.Value < .FromDate1FilterDatePicker.MinValue) Then Return False
      If (.FromDate1FilterDatePicker.Value IsNot Nothing) AndAlso (.FromDate1FilterDatePicker.Value > .FromDate1FilterDatePicker.MaxValue) Then Return False
      If (.ToDate1FilterDatePicker.Value IsNot Nothing) AndAlso (.ToDate1FilterDatePicker.Value < .ToDate1FilterDatePicker.MinValue) Then Return False
      If (.ToDate1FilterDatePicker.Value IsNot Nothing) AndAlso (.ToDate1FilterDatePicker.Value > .ToDate1FilterDatePicker.MaxValue) Then Return False
      If (.FromDate2FilterDatePicker.Value IsNot Nothing) AndAlso (.FromDate2FilterDatePicker.Value < .FromDate2FilterDatePicker.MinValue) Then Return False
      If (.FromDate2FilterDatePicker.Value IsNot Nothing) AndAlso (.FromDate2FilterDatePicker.Value > .FromDate2FilterDatePicker.MaxValue) Then Return False
      If (.ToDate2FilterDatePicker.Value IsNot Nothing) AndAlso (.ToDate2FilterDatePicker.Value < .ToDate2FilterDatePicker.MinValue) Then Return False
      If (.ToDate2FilterDatePicker.Value IsNot Nothing) AndAlso (.ToDate2FilterDatePicker.Value > .ToDate2FilterDatePicker.MaxValue) Then Return False

      Return True
    End With
  End Function

  ''' <summary>
  ''' Turns the stored ClientID into the client name shown in the selector. A null ID or an empty
  ''' search result both clear the display.
  ''' </summary>
  Public Sub ClientIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ClientID IsNot Nothing Then
        ' Arguments are positional: the ID goes in the second slot, and the remaining arguments
        ' are passed as Nothing or False.
        Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(
                                                    Nothing,
                                                    .ClientID,
                                                    Nothing,
                                                    False,
                                                    False,
                                                    False,
                                                    False,
                                                    Nothing)
        ' A failed search throws rather than clearing the display.
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          ' Only the first returned row is used, and its CLIENTNAME becomes the display text.
          .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      Else
        .ClientIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Works the same way for products: the stored ProductID becomes the product's full name in the
  ''' selector, and the display is cleared when there is no ID or no result.
  ''' </summary>
  Public Sub ProductIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ProductID IsNot Nothing Then
        ' ProductID is the third positional argument; all other arguments are passed as Nothing or
        ' False.
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(
                                                              Nothing,
                                                              False,
                                                              .ProductID,
                                                              Nothing,
                                                              Nothing,
                                                              False,
                                                              False,
                                                              False,
                                                              False,
                                                              Nothing,
                                                              Nothing,
                                                              Nothing,
                                                              Nothing,
                                                              Nothing,
                                                              Nothing,
                                                              Nothing,
                                                              False,
                                                              False,
                                                              False,
                                                              False)
        ' As with the client lookup, a failed search throws instead of clearing the display.
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          ' Shows the PRODUCTFULLNAME of the first returned row.
          .ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
        Else
          .ProductIDFilterSelector.Value = Nothing
        End If
      Else
        .ProductIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

#End Region

End Class

End Namespace
