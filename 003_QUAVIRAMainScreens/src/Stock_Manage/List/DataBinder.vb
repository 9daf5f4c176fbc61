' Drives the stock list screen by loading the filter panel's lookup combos and querying current
' stock into the grid. RefreshMainFilters fills each combo from the data layer. On first load it
' clears the filters and presets defaults, from spawn parameters when present. It then cascades
' dependent combos off their parents, resolves the product name and sets whether the filter button
' is visible. Refresh_Grid reads those same filter controls to fetch stock rows, overlays any
' error rows kept from a failed save, and binds the result. Both methods work on the controls in
' _cfg.Fields and store fetched results in the Grid_DATA and FILTER_PANEL_DATA cache items.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Stock_Manage.List
Partial Public Class DataBinder

    Public Property IsDirty As Boolean = False
    ''' <summary>
    ''' Screen configuration that gives access to the controls, the IsInitialised flag, the spawn
    ''' parameters and the screen's DataBinder.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)

        _cfg = configuration

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the current filter values, reapplies pending error rows, and sets the
    ''' error button's visibility and the grid's dirty state.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            '--- GET GRID DATA
            Grid_DATA.CacheItem = DataLayer.Movement_CurrentStock.Get(.DBSearchTextFilterTextBox.Value,
                                                                       .IsActiveFilterCheckBox.IsChecked,
                                                                       .IsBiodynamicFilterCheckBox.IsChecked,
                                                                       .IsFineWineFilterCheckBox.IsChecked,
                                                                       .IsOrganicFilterCheckBox.IsChecked,
                                                                       .IsSparklingFilterCheckBox.IsChecked,
                                                                       .IsStockItemFilter,
                                                                       .LocationIDFilterComboBox.SelectedValue,
                                                                       .ProductCategoryIDFilterComboBox.SelectedValue,
                                                                       .ProductID,
                                                                       .ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                       .ProductTagIDFilterComboBox.SelectedValue,
                                                                       .ProductTypeIDFilterComboBox.SelectedValue,
                                                                       .StockLocationIDFilterComboBox.SelectedValue,
                                                                       .StockTypeIDFilter,
                                                                       .IsVeganFilterCheckBox.IsChecked,
                                                                       .IsVegetarianFilterCheckBox.IsChecked)

            ' A failed fetch stops the refresh here, before the grid or its permissions are
            ' touched.
            If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

            'Manage Permissions
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.CanUse

            ' The fetched table is bound directly, so the columns added next become grid columns.
            Dim dt = Grid_DATA.CacheItem.Data

            With dt.Columns
                ' These five state columns are added to every fetched table. Their defaults mark
                ' each fetched row as valid, not deleted, unchanged and error-free. The error rows
                ' copied in below carry whole ItemArrays, so the table needs these columns in
                ' place first.
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            End With

            ' ErrorData holds rows from an earlier save that failed; they replace their matching
            ' fresh rows so the user's edits and error text are not lost.
            If .Grid.ErrorData IsNot Nothing Then
                Dim rowsNotFound As New List(Of String)

                For Each rowError As DataRow In .Grid.ErrorData.Rows
                    ' A null ProductID marks an error that is not tied to one grid row.
                    Dim ProductID = rowError.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
                    If ProductID IsNot Nothing Then
                        'error rows will always have a ProductID
                        Dim rowsMatching = dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = ProductID).Select(Function(row) row)
                        ' Only the first match is overwritten. For example, an error row for
                        ' ProductID 42 whose match sits at index 5 replaces row 5's values
                        ' wholesale, state columns included.
                        If rowsMatching.Any Then
                            '"Update" the row in the master grid data. Use REAL value because dt.Rows.IndexOf works off the internal number
                            dt.Rows(dt.Rows.IndexOf(rowsMatching(0))).ItemArray = rowError.ItemArray
                        Else
                            ' With no matching row, the error is reported instead. The message
                            ' keeps the error text from the first asterisk onward, e.g.
                            ' "ProductID: 42" followed by that text on the next line.
                            Dim errorText = rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductID.ColumnName, ProductID, vbNewLine, errorText.Substring(errorText.IndexOf("*")) & vbNewLine & ""))
                        End If
                    Else
                        'Move over error rows without a ProductID
                        'like: record updates failed for invalid rows
                        Dim rowNew = dt.NewRow
                        ' NewRow gives a row with the table's schema, so the copied values line up
                        ' with the columns.
                        rowNew.ItemArray = rowError.ItemArray
                        ' Inserting at position 0 puts these general errors at the top of the
                        ' grid.
                        dt.Rows.InsertAt(rowNew, 0)
                    End If
                Next
                ' All unplaced errors go into one message box rather than one box per row.
                If rowsNotFound.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowsNotFound.ToArray)}")
                End If
                ' For example, with 3 error rows and 1 not found, 3 > 1, so at least one error
                ' reached the grid and the button is shown (disabled); if every error row was
                ' unmatched, the button is hidden.
                If .Grid.ErrorData.Rows.Count > rowsNotFound.Count Then
                    'if errors can be shown on the grid, show the ERROR button
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUseButDisabled
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.CannotSee
                End If
                ' The grid now holds unsaved, failed rows, so it is flagged dirty even though the
                ' data was just reloaded.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.CannotSee
                ' With no pending errors, the fresh data matches the database and the grid is
                ' clean.
                .Grid.IsDirty = False
            End If
            ' Cleared after use so the next refresh does not apply the same errors again.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(dt)

            ' Applied after binding so the CanUse runtime permission set above reaches the newly
            ' bound grid.
            .Grid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' Loads and presets the filter panel. Lookup lists are fetched on every call, but defaults are
    ''' applied only while _cfg.IsInitialised is false. Events are suppressed throughout so that
    ''' setting values does not re-trigger refreshes.
    ''' </summary>
    Public Sub RefreshMainFilters()

        With _cfg.Fields
            'prevent re-runs
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' The Finally block resets the suppression flag even when a ScreenDataException is
            ' thrown, so a failed lookup does not leave events switched off.
            Try
            '--- INITIAL SET UP ONLY
            If Not _cfg.IsInitialised Then
                ' Gives a first load a known blank state; the defaults and spawn values below are
                ' applied on top of it.
                .DBSearchTextFilterTextBox.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .StockLocationIDFilterComboBox.SelectedValue = Nothing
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
                .IsActiveFilterCheckBox.IsChecked = False
                .StockTypeIDFilter = Nothing
                .IsStockItemFilter = False
            End If

            ' The location list is reloaded on every call, not only the first, so a later call
            ' re-initialises the combo with current data.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = DataLayer.Location_SimpleList.Get(False, False, True, True, False, True, False, False)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            '******** PRESET DEFAULT VALUES
            If Not _cfg.IsInitialised Then
                '--- SPAWN/COPY
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' A spawned screen opens on the caller's location. The stock location cascade
                    ' below reads this value, so it must be set first.
                    .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                End If
            End If

            ' Product types feed the category cascade further down.
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = DataLayer.ProductType_SimpleList.Get(False)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

            '80079F
            FILTER_PANEL_DATA.ProductTagID_CACHEITEM = DataLayer.ProductTag.Get()
            ' Each lookup throws on failure like the others, so one bad lookup stops the whole
            ' filter load.
            If Not FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM)
            .ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)
            '------------

            '******** PRESET DEFAULT VALUES
            If Not _cfg.IsInitialised Then
                '--- SPAWN/COPY
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Only a fresh, non-spawned screen gets these defaults. A spawned screen keeps
                    ' the values cleared at the top, so its active filter stays off.
                    .IsOrganicFilterCheckBox.IsChecked = False
                End If
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsBiodynamicFilterCheckBox.IsChecked = False
                End If
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsFineWineFilterCheckBox.IsChecked = False
                End If
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsSparklingFilterCheckBox.IsChecked = False
                End If
                '80079F
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsVegetarianFilterCheckBox.IsChecked = False
                End If
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsVeganFilterCheckBox.IsChecked = False
                End If
                '------------
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The active filter is the one flag that defaults on for a fresh screen.
                    .IsActiveFilterCheckBox.IsChecked = True
                End If
            End If

            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' A fresh screen uses stock type 1, and a spawned screen takes the caller's
                    ' StockTypeID.
                    .StockTypeIDFilter = 1 'REPLACED STOCKTYPEID WITH VALUE.
                End If
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .StockTypeIDFilter = _cfg.SpawnParameters.StockTypeID
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The stock item filter is switched on only for a fresh screen; a spawned
                    ' screen leaves it as cleared above.
                    .IsStockItemFilter = 1 'STOCK LEVELS HAVE VALUE
                End If
            End If
            'STOCK LOCATIONS
            If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' Stock locations are fetched for the chosen location only. With no location
                ' chosen, that combo is emptied and disabled instead.
                FILTER_PANEL_DATA.StockLocationID_CACHEITEM = DataLayer.StockLocation.Get(Nothing, .LocationIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM)
                .StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                .StockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUse
            Else
                .StockLocationIDFilterComboBox.SelectedValue = Nothing
                .StockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUseButDisabled
            End If

            'PRODUCTCATEGORY
            If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' These three blocks must run in this order to cascade. With no product type,
                ' category is cleared at 208. The subcategory test then sees no category, so
                ' subcategory is cleared and disabled too.
                FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUse
            Else
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUseButDisabled
            End If
            'PRODUCTsUBCATEGORY
            If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' Subcategories are filtered by category alone; the second argument is passed as
                ' Nothing.
                FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUse
            Else
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.CanUseButDisabled
            End If
            '******** PRESET DEFAULT VALUES
            If Not _cfg.IsInitialised Then
                '--- SPAWN/COPY/LINKED SCREEN
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The spawned ProductID is set last, and the display name is resolved from it
                    ' just below.
                    .ProductID = _cfg.SpawnParameters.ProductID
                End If
            End If

            ' Runs inside the Try so the lookup's value change happens while events are still
            ' suppressed.
            ProductIDFilterSelector_SetDisplayValue()

            Finally
            'allow re-runs
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            'check parameters?
            If _cfg.DataBinder.Filters_IsValid Then
                ' The filter button is shown with full rights only when the filters pass
                ' validation, and hidden otherwise. This check runs after the Finally block, so
                ' events are live again.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.CannotSee
            End If

        End With

    End Sub

    ''' <summary>
    ''' Validity currently rests on the single Filters_IsSelected check.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            If Not Filters_IsSelected() Then Return False

            Return True
        End With
    End Function

    ''' <summary>
    ''' Turns the ProductID filter into the text shown in its selector by searching for that one
    ''' product ID.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()

        With _cfg.Fields
            If .ProductID IsNot Nothing Then
                ' Only the product ID argument is supplied; every other criterion is Nothing or
                ' False.
                Dim searchResult = DataLayer.Product_Search.Get(Nothing, Nothing, .ProductID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                ' A failed search throws rather than leaving a stale name in the selector.
                If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                Dim dtSearchResults = searchResult.Data
                If Common.Helpers.GeneralHelpers.IsNotEmpty(dtSearchResults) Then
                    ' The first row's full name is used; an ID that matches nothing leaves the
                    ' selector blank.
                    .ProductIDFilterSelector.Value = dtSearchResults.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString
                Else
                    .ProductIDFilterSelector.Value = Nothing
                End If
            Else
                ' No ProductID means no product filter, so the selector is cleared.
                .ProductIDFilterSelector.Value = Nothing
            End If
        End With

    End Sub

End Class
End Namespace
