' Loads the stock-total list grid and its filter panel from the data layer, using the filter
' controls held in _cfg.Fields. RefreshMainFilters resets the filters on a first load and fills
' the lookup combo boxes, loading dependent ones only when their parent has a value. It then
' applies any spawn product and sets the supplier and product selectors' display text.
' Refresh_Grid reads those same filter values to fetch the grid rows, then merges in any rows held
' in Grid.ErrorData before rebinding and clears ErrorData. Any failed data-layer call stops the
' method by throwing ScreenDataException.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Namespace Stock_Total.List
Partial Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration. Every method here reads and writes controls through
    ''' _cfg.Fields, and checks _cfg.IsInitialised and _cfg.SpawnParameters to tell a first load
    ''' from later refreshes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Fetches rows for the current filters, adds five status columns and overlays any pending
    ''' error rows, then rebinds the grid. Grid.ErrorData is consumed here because it is set to
    ''' Nothing at the end, so a second call shows only freshly fetched rows.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields

            ' Every filter control value is passed by position, so the argument order must match
            ' the data-layer Get signature. Combo boxes with no selection pass their empty
            ' SelectedValue straight through.
            Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.Get(.DBSearchTextFilterTextBox.Value, .FilterSupplierID, .FilterSupplierQuoteIDFilterComboBox.SelectedValue, .HasDutyPaidStockFilterCheckBox.IsChecked, _
                                                                                               .IsActiveFilterCheckBox.IsChecked, .IsBiodynamicFilterCheckBox.IsChecked, _
                                                                                               .IsDutyPaidStockRequiredFilterCheckBox.IsChecked, .IsFineWineFilterCheckBox.IsChecked, .IsOrganicFilterCheckBox.IsChecked, _
                                                                                               .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked, .IsSparklingFilterCheckBox.IsChecked, .IsStockItemFilter, .IsVeganFilterCheckBox.IsChecked, .IsVegetarianFilterCheckBox.IsChecked, _
                                                                                               .ProductCategoryIDFilterComboBox.SelectedValue, .ProductID, .ProductSubCategoryIDFilterComboBox.SelectedValue, _
                                                                                               .ProductTagIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .VintageFilterTextBox.Value, .ProducerIDFilterComboBox.SelectedValue, _
                                                                                               .IsAgencyFilterCheckBox.IsChecked, .IsVindiesFilterCheckBox.IsChecked)

            ' A failed fetch throws here, before .Grid.RefreshGrid is reached, so the grid keeps
            ' the rows it already had bound.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' This permission is only recorded here. It takes effect at ApplyPermissionType, after
            ' the new data has been bound.
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridData = Grid_DATA.CacheItem.Data

            ' The five status columns are added to the fetched table before the error merge,
            ' because error rows are copied in by ItemArray position and must line up column for
            ' column with this table. The defaults mark each fetched row as valid, not deleted,
            ' unchanged and error-free.
            gridData.Columns.Add( _
                New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With { _
                    .DefaultValue = True _
                } _
            )

            gridData.Columns.Add( _
                New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With { _
                    .DefaultValue = False _
                } _
            )

            gridData.Columns.Add( _
                New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With { _
                    .DefaultValue = False _
                } _
            )

            gridData.Columns.Add( _
                New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With { _
                    .DefaultValue = False _
                } _
            )

            gridData.Columns.Add( _
                New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With { _
                    .DefaultValue = "" _
                } _
            )

            ' When the grid carries error rows, each one is merged into the freshly fetched table
            ' rather than dropped by the refresh.
            If Not .Grid.ErrorData Is Nothing Then

                Dim invalidErrorRows As New List(Of String)

                For Each errorRow As DataRow In .Grid.ErrorData.Rows

                    ' The ProductID decides what happens to the row. A value means a fetched row
                    ' with the same ProductID is overwritten. No value means the row is inserted
                    ' at the top as a new row.
                    Dim c_PRODUCTID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)

                    If c_PRODUCTID.HasValue Then

                        ' VB nullable equality yields Nothing when either side is Nothing, and
                        ' Where treats that as false, so fetched rows with no ProductID never
                        ' match.
                        Dim errorMatchRow = From row As DataRow In gridData.Rows _
                                            Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = c_PRODUCTID _
                                            Select row

                        ' No fetched row has this ProductID, so the error cannot be shown on the
                        ' grid and is collected for the message instead. Only the error text from
                        ' the first "*" onward is kept. For example, ProductID 42 gives the
                        ' ProductID column name, then ": 42", a line break and that trimmed text.
                        If Not errorMatchRow.Any Then

                            Dim c_ERRORTEXT = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                            invalidErrorRows.Add(String.Format("{0}: {1}{2}{3}", _
                                                               Fields.Grid_Columns.ProductID.ColumnName, _
                                                               c_PRODUCTID, _
                                                               vbCrLf, _
                                                               c_ERRORTEXT.Substring(c_ERRORTEXT.IndexOf("*")) & vbCrLf & "" _
                                               ))

                        Else

                            ' The whole matched row is replaced with the error row's values,
                            ' including its flag and error text columns. If several fetched rows
                            ' share the ProductID, only the first one is overwritten.
                            gridData.Rows(gridData.Rows.IndexOf(errorMatchRow(0))).ItemArray = errorRow.ItemArray

                        End If

                    Else

                        ' Each row without a ProductID is inserted at index 0, so these rows
                        ' appear above the fetched rows, in reverse of their ErrorData order.
                        Dim newRow As DataRow = gridData.NewRow
                        newRow.ItemArray = errorRow.ItemArray

                        gridData.Rows.InsertAt(newRow, 0)

                    End If

                Next

                ' All unmatched errors are reported in a single message after the loop, so the
                ' user sees one prompt per refresh rather than one per row.
                If invalidErrorRows.Count > 0 Then

                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCr & vbLf & vbCr & vbLf, vbCr & vbLf & vbCr & vbLf, String.Join(vbCrLf, invalidErrorRows.ToArray)), False)

                End If

                ' The error button shows when at least one error row reached the grid. With 3
                ' error rows of which 1 is unmatched, 3 > 1 shows it; with all 3 unmatched, 3 > 3
                ' is false and the button is hidden. Rows without a ProductID always count as
                ' shown.
                If .Grid.ErrorData.Rows.Count > invalidErrorRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                ' The grid is marked dirty whenever error rows were supplied, even if none of them
                ' could be shown.
                .Grid.IsDirty = True

            Else

                ' With no error rows, the error button is hidden and the grid is marked clean.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                .Grid.IsDirty = False

            End If

            ' ErrorData is cleared before rebinding, so the same rows are not merged again on the
            ' next refresh.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(gridData, Nothing)

            ' Applies the runtime permission set before the fetch, now that the grid holds the new
            ' data.
            .Grid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

#Region " Main (Filter) "

    ''' <summary>
    ''' Rebuilds the filter panel. On a first load every filter is reset; then the product type, tag
    ''' and producer lists are loaded. The supplier quote, category and subcategory lists are loaded
    ''' only when their parent value is set. Finally a spawn ProductID is applied and the selector
    ''' display texts are filled.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events are suppressed while values are set in code. The Finally block sets the flag
            ' back to False even when a lookup throws, so a failed load does not leave events
            ' switched off.
            WFSV.IsSuppressEvents = True
            Try

            ' On a first load every filter starts empty or unchecked. This includes the active and
            ' stock-item filters, which are turned on further down only when there is no spawn
            ' value.
            If Not _cfg.IsInitialised Then
                .DBSearchTextFilterTextBox.Value = Nothing
                .FilterSupplierID = Nothing
                .FilterSupplierQuoteIDFilterComboBox.SelectedValue = Nothing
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
                .IsAgencyFilterCheckBox.IsChecked = False
                .IsVindiesFilterCheckBox.IsChecked = False
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .ProductID = Nothing
                .VintageFilterTextBox.Value = Nothing
                .IsDutyPaidStockRequiredFilterCheckBox.IsChecked = False
                .HasDutyPaidStockFilterCheckBox.IsChecked = False
                .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked = False
                .IsActiveFilterCheckBox.IsChecked = False
                .IsStockItemFilter = False
            End If

            ' The product type list is reloaded on every call, not only on a first load.
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get(False)

            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
            End If

            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.productTypeId, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.productTypeName)

            FILTER_PANEL_DATA.ProductTagID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.Get()

            If Not FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False)
            End If

            .ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.productTagId, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.productTagName)

            ' The first-load default of each flag filter depends on whether the screen was opened
            ' with a spawn value. These flags default to unchecked.
            If Not _cfg.IsInitialised Then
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

            FILTER_PANEL_DATA.ProducerID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.Get(Nothing, False)

            If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
            End If

            .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.producerId, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.producerName)

            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsDutyPaidStockRequiredFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .HasDutyPaidStockFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked = False
                End If
            End If
            ' On a first load with no spawn value, the active and stock-item filters are turned
            ' on. A first load with a spawn value keeps both at False from the reset above. For
            ' example, opening normally gives IsActive True and IsStockItemFilter True, while
            ' opening with a spawn value gives both False.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsActiveFilterCheckBox.IsChecked = True
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsStockItemFilter = True
                End If
            End If

            ' The supplier quote list depends on the chosen supplier. With a supplier set, only
            ' that supplier's quotes are loaded and the combo is enabled. Otherwise the combo is
            ' cleared and its dependency permission drops from Enabled to Visible.
            If .FilterSupplierID.HasValue Then
                FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, .FilterSupplierID, Nothing)

                If Not FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM, False, False)
                End If

                .FilterSupplierQuoteIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.supplierQuoteId, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.supplierQuoteName)

                .FilterSupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            Else
                .FilterSupplierQuoteIDFilterComboBox.SelectedValue = Nothing
                .FilterSupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
            End If

            ' Category depends on product type, and subcategory depends on category, so this order
            ' matters. Clearing the category here when no type is chosen makes the subcategory
            ' check below find no value and clear as well: type unset gives category Nothing,
            ' which gives subcategory Nothing.
            If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
                End If

                .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.productCategoryId, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.productCategoryName)

                .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            Else
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
            End If

            If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)

                If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
                End If

                .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.productSubCategoryId, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.productSubCategoryName)

                .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            Else
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
            End If

            ' A spawned first load filters by the product passed in. This runs after the reset
            ' above, which had set ProductID to Nothing.
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .ProductID = _cfg.SpawnParameters.ProductID
                End If
            End If

            ' The supplier and product selectors display names looked up from their IDs. This runs
            ' after the spawn ProductID is applied, so the product name matches it.
            FilterSupplierIDFilterSelector_SetDisplayValue()
            ProductIDFilterSelector_SetDisplayValue()

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Validity is checked after events resume. When the filters are invalid, the filter
            ' button is hidden rather than just disabled.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns False when the vintage lies outside the text box's MinValue to MaxValue range, and
    ''' otherwise defers to Filters_IsSelected. An empty vintage skips the range check entirely.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            If Not .VintageFilterTextBox.Value Is Nothing Then
                If .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                    Return False
                ElseIf .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                    Return False
                End If
            End If

            If Not Filters_IsSelected() Then
                Return False
            End If

            Return True

        End With
    End Function

    ''' <summary>
    ''' Shows the supplier name for FilterSupplierID by searching suppliers on that ID and reading
    ''' the first result row. No ID or no match clears the selector, and a failed search throws.
    ''' </summary>
    Public Sub FilterSupplierIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            If .FilterSupplierID.HasValue Then

                Dim searchResult = CType(RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .FilterSupplierID), CacheItem)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim resultTable As DataTable = searchResult.Data

                If GeneralHelpers.IsNotEmpty(resultTable) Then
                    .FilterSupplierIDFilterSelector.Value = resultTable.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.supplierName).ToString
                Else
                    .FilterSupplierIDFilterSelector.Value = Nothing

                End If
            Else
                .FilterSupplierIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Follows the same pattern for the product. Product_Search is called with ProductID as the
    ''' only key and every other argument Nothing or False. The first row's productFullName becomes
    ''' the selector text, and no ID or no match clears it.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            If .ProductID.HasValue Then

                Dim searchResult = CType(RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False), CacheItem)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim resultTable As DataTable = searchResult.Data

                If GeneralHelpers.IsNotEmpty(resultTable) Then
                    .ProductIDFilterSelector.Value = resultTable.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.productFullName).ToString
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
