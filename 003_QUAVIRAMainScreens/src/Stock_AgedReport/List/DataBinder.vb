' Loads the aged stock report into the grid using the filter panel's current checkbox, combo and
' product selections, and fills the panel's dropdown lists. Refresh_Grid fetches the rows and adds
' bookkeeping columns. It then merges in any error rows held on the grid, rebinds the grid and
' reapplies its permissions. RefreshMainFilters clears the filters on first load and loads the
' type and producer lists. It then cascades the category and subcategory lists from the selections
' above them and shows the selected product's name. Every data call checks Success and throws
' ScreenDataException on failure, so a failed lookup stops the refresh part way.
Imports System.ComponentModel
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Stock_AgedReport.List
    ''' <summary>
    ''' Reads and writes the controls reached through the configuration's Fields, and stores fetched
    ''' results in Grid_DATA and FILTER_PANEL_DATA.
    ''' </summary>
    Public Class DataBinder

#Region "Dependencies"
        Private ReadOnly _cfg As Configuration
#End Region

#Region "State"
        Public Property IsDirty As Boolean = False
#End Region

#Region "Construction"
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub
#End Region

#Region "Methods"
        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' Arguments are positional, so their order must match the parameter list of
                ' Product_AgedStockReport.Get, not the order of the controls on screen. Each
                ' checkbox is read through .Value, and RefreshMainFilters gives each one False on
                ' first load.
                Grid_DATA.CacheItem = DataLayer.Product_AgedStockReport.Get(
                    .IsBiodynamicFilterCheckBox.IsChecked.Value,
                    .IsFineWineFilterCheckBox.IsChecked.Value,
                    .IsOrganicFilterCheckBox.IsChecked.Value,
                    .IsSparklingFilterCheckBox.IsChecked.Value,
                    .ProducerIDFilterComboBox.SelectedValue,
                    .ProductCategoryIDFilterComboBox.SelectedValue,
                    .ProductID,
                    .ProductSubCategoryIDFilterComboBox.SelectedValue,
                    .ProductTypeIDFilterComboBox.SelectedValue,
                    .IsVeganFilterCheckBox.IsChecked.Value,
                    .IsVegetarianFilterCheckBox.IsChecked.Value
                )
                ' The result is stored in Grid_DATA before the Success check, so a failed result
                ' stays cached when the exception is thrown.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ENABLED

                Dim dataTable = Grid_DATA.CacheItem.Data

                ' These five columns give every fetched row default flags: valid, not deleted,
                ' unchanged, no error and empty error text. Error rows are copied in by ItemArray,
                ' which assigns values by position, so the error table's columns must be in the
                ' same order as this table's.
                dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Error rows kept on the grid are merged into the newly fetched table, matched on
                ' ProductID.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim warnings As New List(Of String)
                    For Each row As DataRow In .Grid.ErrorData.Rows
                        ' A row with no ProductID is treated as a new row, and a row with an ID is
                        ' matched against the fetched rows.
                        Dim grid_PRIMARY_KEY_ID = row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
                        If grid_PRIMARY_KEY_ID IsNot Nothing Then
                            Dim updates = From r As DataRow In dataTable.Rows Where r.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = grid_PRIMARY_KEY_ID Select r
                            ' An ID that no longer appears in the fetched data can't be shown, so
                            ' it becomes a warning instead.
                            If Not updates.Any Then
                                Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' A warning for ID 42 reads "ProductID: 42", then a line break,
                                ' then the error text from its first asterisk onward.
                                warnings.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {grid_PRIMARY_KEY_ID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) & vbNewLine}")
                            Else
                                ' Only the first fetched row with the same ProductID is replaced,
                                ' and all its values are overwritten by the error row's values.
                                dataTable.Rows(dataTable.Rows.IndexOf(updates(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim added = dataTable.NewRow
                            added.ItemArray = row.ItemArray
                            ' New rows go in at index 0, so they appear above the fetched rows in
                            ' the order they are inserted.
                            dataTable.Rows.InsertAt(added, 0)
                        End If
                    Next
                    If warnings.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, warnings.ToArray)}")
                    End If

                    ' The error button stays visible (disabled) if at least one error row reached
                    ' the grid, and is hidden otherwise. For example, 3 error rows with 1 warning
                    ' gives 3 > 1, so DISABLE; 2 rows with 2 warnings gives HIDE.
                    If .Grid.ErrorData.Rows.Count > warnings.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DISABLE
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDE
                    End If
                    ' Merged error rows carry unsaved values, so the grid is marked dirty. With no
                    ' error data it is marked clean.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDE
                    .Grid.IsDirty = False
                End If
                ' ErrorData is cleared so the next refresh does not merge the same rows again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(dataTable, Nothing)
                ' Applied after rebinding so the ENABLED runtime permission set above takes
                ' effect.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields

                ' Event suppression is turned on while the combos and checkboxes are changed, and
                ' the Finally block turns it off even if a lookup throws.
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' These resets run only on the first load; later refreshes keep the user's
                ' selections.
                If Not _cfg.IsInitialised Then
                    .ProductTypeIDFilterComboBox.SelectedValue = New Integer?
                    .ProducerIDFilterComboBox.SelectedValue = New Integer?
                    .ProductID = New Integer?
                    .ProductCategoryIDFilterComboBox.SelectedValue = New Integer?
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = New Integer?

                    .IsOrganicFilterCheckBox.IsChecked = New Boolean?(False)
                    .IsBiodynamicFilterCheckBox.IsChecked = New Boolean?(False)
                    .IsFineWineFilterCheckBox.IsChecked = New Boolean?(False)
                    .IsSparklingFilterCheckBox.IsChecked = New Boolean?(False)
                    .IsVegetarianFilterCheckBox.IsChecked = New Boolean?(False)
                    .IsVeganFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                ' The type and producer lists are loaded on every refresh, whatever is already
                ' selected.
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = DataLayer.ProductType_SimpleList.Get()
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                End If
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

                FILTER_PANEL_DATA.ProducerID_CACHEITEM = DataLayer.Producer_List.Get()
                If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
                End If
                .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, DAL.Silos.Producer_List.Fields.PRODUCERID, DAL.Silos.Producer_List.Fields.PRODUCERNAME)

                ' On first load, when there is no spawn call value, each checkbox is set to False
                ' again after the lists are loaded.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOrganicFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsBiodynamicFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsFineWineFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsSparklingFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVegetarianFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVeganFilterCheckBox.IsChecked = New Boolean?(False)
                End If

                ' Categories depend on the selected product type. With no type selected, the
                ' category is cleared and disabled, which in turn makes the subcategory block
                ' below clear and disable itself.
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The first parameter of ProductCategory.Get is left out, and the type ID goes
                    ' in the second position.
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = DataLayer.ProductCategory.Get(, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                    End If
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
                Else
                    .ProductCategoryIDFilterComboBox.SelectedValue = New Integer?
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DISABLE
                End If

                If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Subcategories are loaded only for a selected category. This check runs after
                    ' the block above, which may have just cleared the category.
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                    End If
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
                Else
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = New Integer?
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DISABLE
                End If
                ' Called inside the Try so the selector's display update also runs with events
                ' suppressed.
                ProductIDFilterSelector_SetDisplayValue()

                Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Checked after the Finally block, through the configuration's DataBinder.
                ' Filters_IsValid returns True, so the filter button is set to ENABLED.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HIDE
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns True in every case and reads none of the fields.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

        ''' <summary>
        ''' Shows the full name of the product whose ID is in ProductID, looked up through
        ''' Product_Search. If there is no ID, or the search finds no rows, the display value is
        ''' cleared. A failed search throws ScreenDataException.
        ''' </summary>
        Public Sub ProductIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ProductID IsNot Nothing Then
                    Dim searchResult = DataLayer.Product_Search.Get(ProductID:=.ProductID)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim dt = searchResult.Data
                    If GeneralHelpers.IsNotEmpty(dt) Then
                        ' Only the first returned row is used.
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
