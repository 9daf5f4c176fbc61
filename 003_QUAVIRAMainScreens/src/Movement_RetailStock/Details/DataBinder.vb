' Loads the filter panel and two grids of a retail stock movement screen, driving every control
' through the Fields object of the shared Configuration. RefreshMainFilters resets the filters on
' first load and fills the lookup combo boxes. It then cascades product type to category to
' sub-category, resolves the selector display text and enables the filter button only when
' Filters_IsValid passes. Refresh_Grid and Refresh_CategorisedGrid each run the same filtered
' data-layer query from whatever the filter controls hold at call time. Each adds status columns,
' merges back any error rows still held on its grid, rebinds, and reapplies control permissions.
' Query results and lookup lists are stored in the Grid_DATA, CategorisedGrid_DATA and
' FILTER_PANEL_DATA holders, not in this instance.
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Movement_RetailStock.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration and a dirty flag; every result is written
    ''' to controls or to the shared cache holders.
    ''' </summary>
    Public Class DataBinder


#Region " Private Members "

        ''' <summary>
        ''' Source of the Fields controls, the initialisation state and the spawn parameters that
        ''' every method reads; set once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region


#Region " Public Properties "

        ''' <summary>
        ''' Starts False in the constructor and is not changed by any method in this class.
        ''' </summary>
        Public Property IsDirty As Boolean

#End Region


#Region " Constructor "


#End Region


#Region " Public Methods "

        ''' <summary>
        ''' Initialiser
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' A new binder always begins clean; nothing here sets the flag back to True.
            IsDirty = False
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Rebuilds the main grid from the current filter values and re-merges rows that failed
        ''' validation on an earlier save, so their error state stays visible.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim screenFields As Fields = _cfg.Fields

            ' Arguments are positional and must keep the data layer's parameter order. Checkbox
            ' filters pass IsChecked.Value, and the vintage and strength boxes are cast to
            ' nullable numbers so an empty box passes Nothing. The result goes into the holder
            ' before it is checked, so a failed result stays there when the next line throws.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement_RetailStock.Get(CStr(screenFields.DBSearchTextFilterTextBox.Value), screenFields.ColourIDFilterComboBox.SelectedValue, screenFields.HasStockFilterCheckBox.IsChecked.Value, screenFields.IsActiveFilterCheckBox.IsChecked.Value, screenFields.IsBiodynamicFilterCheckBox.IsChecked.Value, screenFields.IsFineWineFilterCheckBox.IsChecked.Value, screenFields.IsOrganicFilterCheckBox.IsChecked.Value, screenFields.IsSparklingFilterCheckBox.IsChecked.Value, screenFields.ProducerIDFilterComboBox.SelectedValue, screenFields.ProductCategoryIDFilterComboBox.SelectedValue, screenFields.ProductID, screenFields.ProductSubCategoryIDFilterComboBox.SelectedValue, screenFields.ProductTagIDFilterComboBox.SelectedValue, screenFields.ProductTypeIDFilterComboBox.SelectedValue, screenFields.ProductVarietyIDFilterComboBox.SelectedValue, screenFields.SearchRegionIDFilterComboBox.SelectedValue, screenFields.SupplierID, DirectCast(screenFields.VintageFilterTextBox.Value, Integer?), screenFields.IsVeganFilterCheckBox.IsChecked.Value, screenFields.IsVegetarianFilterCheckBox.IsChecked.Value, screenFields.IsAgencyFilterCheckBox.IsChecked.Value, screenFields.IsVindiesFilterCheckBox.IsChecked.Value, screenFields.IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, screenFields.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, DirectCast(screenFields.MaxProductStrengthFilterTextBox.Value, Decimal?), DirectCast(screenFields.MinProductStrengthFilterTextBox.Value, Decimal?))
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

            ' Grants full runtime permission to the grid; it takes effect only when
            ' ApplyPermissionType runs at the end, together with the error-button permission
            ' chosen below.
            DirectCast(screenFields.Grid, BaseControl).ControlPermissions.RuntimePermissionType = PermissionType.Full

            Dim data As DataTable = Grid_DATA.CacheItem.Data
            ' These five status columns are added before the merge because error rows carry the
            ' same columns. Assigning their ItemArray onto fetched rows needs the table to have
            ' them. Defaults mark a fetched row as valid, not deleted, unchanged, without an error
            ' and with empty error text.
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData is non-Nothing only when the grid still holds rows from an earlier failed
            ' save; it is cleared after every refresh.
            If screenFields.Grid.ErrorData IsNot Nothing Then
                Dim errors As New List(Of String)

                For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
                    ' The ProductID decides how an error row is merged: rows with an ID are
                    ' matched against fetched rows, rows without one are added as extra rows.
                    Dim productID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)

                    If productID.HasValue Then
                        ' A fetched row whose ProductID is Nothing gives a Nothing comparison,
                        ' which Where treats as False, so it never matches. The query is deferred
                        ' and is scanned again by Any and by ElementAtOrDefault.
                        Dim matchingRows As IEnumerable(Of DataRow) = From row As DataRow In data.Rows
                                                                      Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = productID
                                                                      Select row

                        ' No fetched row has this ID under the current filters, so the error
                        ' cannot be shown on the grid and is collected for the message below
                        ' instead.
                        If Not matchingRows.Any() Then
                            Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Each entry reads as the ProductID column name and value, a line
                            ' break, then the stored error text from its first asterisk onward and
                            ' another line break.
                            errors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductID.ColumnName, productID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
                        Else
                            ' Only the first matching row is overwritten, and it takes every value
                            ' of the error row, including the status and error columns.
                            data.Rows(data.Rows.IndexOf(matchingRows.ElementAtOrDefault(0))).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        ' Each row without an ID is inserted at position 0, so these rows sit
                        ' above the fetched rows in reverse order. Error rows A then B end up as
                        ' B, A at the top.
                        Dim newRow As DataRow = data.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        data.Rows.InsertAt(newRow, 0)
                    End If
                Next

                ' The unmatched rows are reported together in one message after the loop rather
                ' than one message per row.
                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errors.ToArray())), False)

                ' The error button stays usable in read-only form when at least one error row
                ' reached the grid. With 3 error rows of which 1 is unmatched, 3 > 1 gives
                ' ReadOnly. With 2 rows both unmatched, 2 > 2 fails and the button is disabled.
                If screenFields.Grid.ErrorData.Rows.Count > errors.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                ' The grid is flagged dirty whenever error rows were merged in, and the flag is
                ' cleared on a plain refresh below.
                screenFields.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                screenFields.Grid.IsDirty = False
            End If

            ' Clearing ErrorData before rebinding stops the next refresh from merging the same
            ' error rows again.
            screenFields.Grid.ErrorData = Nothing
            screenFields.Grid.RefreshGrid(data, Nothing)

            ' Applies the runtime permission set above together with the design permission chosen
            ' for the error-button column.
            DirectCast(screenFields.Grid, BaseControl).ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Mirrors Refresh_Grid step for step for the categorised grid, using the same query and
        ''' filters but its own cache holder and column definitions. A change to the merge or
        ''' permission logic must be made in both methods.
        ''' </summary>
        Public Sub Refresh_CategorisedGrid()
            Dim screenFields As Fields = _cfg.Fields

            ' Runs the same positional filter call as the main grid; the result is kept in
            ' CategorisedGrid_DATA, even when it failed, before the check below.
            CategorisedGrid_DATA.CacheItem = RENNONOR.DataLayer.Movement_RetailStock.Get(CStr(screenFields.DBSearchTextFilterTextBox.Value), screenFields.ColourIDFilterComboBox.SelectedValue, screenFields.HasStockFilterCheckBox.IsChecked.Value, screenFields.IsActiveFilterCheckBox.IsChecked.Value, screenFields.IsBiodynamicFilterCheckBox.IsChecked.Value, screenFields.IsFineWineFilterCheckBox.IsChecked.Value, screenFields.IsOrganicFilterCheckBox.IsChecked.Value, screenFields.IsSparklingFilterCheckBox.IsChecked.Value, screenFields.ProducerIDFilterComboBox.SelectedValue, screenFields.ProductCategoryIDFilterComboBox.SelectedValue, screenFields.ProductID, screenFields.ProductSubCategoryIDFilterComboBox.SelectedValue, screenFields.ProductTagIDFilterComboBox.SelectedValue, screenFields.ProductTypeIDFilterComboBox.SelectedValue, screenFields.ProductVarietyIDFilterComboBox.SelectedValue, screenFields.SearchRegionIDFilterComboBox.SelectedValue, screenFields.SupplierID, DirectCast(screenFields.VintageFilterTextBox.Value, Integer?), screenFields.IsVeganFilterCheckBox.IsChecked.Value, screenFields.IsVegetarianFilterCheckBox.IsChecked.Value, screenFields.IsAgencyFilterCheckBox.IsChecked.Value, screenFields.IsVindiesFilterCheckBox.IsChecked.Value, screenFields.IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, screenFields.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, DirectCast(screenFields.MaxProductStrengthFilterTextBox.Value, Decimal?), DirectCast(screenFields.MinProductStrengthFilterTextBox.Value, Decimal?))
            If Not CategorisedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(CategorisedGrid_DATA.CacheItem, False, False)

            DirectCast(screenFields.CategorisedGrid, BaseControl).ControlPermissions.RuntimePermissionType = PermissionType.Full

            Dim data As DataTable = CategorisedGrid_DATA.CacheItem.Data
            ' Status columns must exist before error rows are copied in by ItemArray; the defaults
            ' mark fetched rows as valid and error-free.
            data.Columns.Add(New DataColumn(Fields.CategorisedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            data.Columns.Add(New DataColumn(Fields.CategorisedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.CategorisedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.CategorisedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.CategorisedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If screenFields.CategorisedGrid.ErrorData IsNot Nothing Then
                Dim errors As New List(Of String)

                For Each errorRow As DataRow In screenFields.CategorisedGrid.ErrorData.Rows
                    Dim productID As Integer? = errorRow.Field(Of Integer?)(Fields.CategorisedGrid_Columns.ProductID.ColumnName)

                    If productID.HasValue Then
                        ' A fetched row with a Nothing ProductID never matches; only the first
                        ' match is overwritten further down.
                        Dim matchingRows As IEnumerable(Of DataRow) = From row As DataRow In data.Rows
                                                                      Where row.Field(Of Integer?)(Fields.CategorisedGrid_Columns.ProductID.ColumnName) = productID
                                                                      Select row

                        If Not matchingRows.Any() Then
                            Dim errorText As String = errorRow.Field(Of String)(Fields.CategorisedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The unmatched entry holds the ProductID and the error text from its
                            ' first asterisk onward, and is shown in the combined message after
                            ' the loop.
                            errors.Add(String.Format("{0}: {1}{2}{3}", Fields.CategorisedGrid_Columns.ProductID.ColumnName, productID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
                        Else
                            data.Rows(data.Rows.IndexOf(matchingRows.ElementAtOrDefault(0))).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        Dim newRow As DataRow = data.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        ' Rows without an ID go to the top in reverse order of the error data.
                        data.Rows.InsertAt(newRow, 0)
                    End If
                Next

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errors.ToArray())), False)

                ' ReadOnly when any error row reached the grid; Disabled when every error row was
                ' unmatched.
                If screenFields.CategorisedGrid.ErrorData.Rows.Count > errors.Count Then
                    Fields.CategorisedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                Else
                    Fields.CategorisedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                screenFields.CategorisedGrid.IsDirty = True
            Else
                Fields.CategorisedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                screenFields.CategorisedGrid.IsDirty = False
            End If

            ' Cleared so the same error rows are not merged again on the next refresh.
            screenFields.CategorisedGrid.ErrorData = Nothing
            screenFields.CategorisedGrid.RefreshGrid(data, Nothing)

            DirectCast(screenFields.CategorisedGrid, BaseControl).ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Sets up the whole filter panel. On first load it clears every filter, then reloads each
        ''' lookup list, settles the dependent combos and refreshes the selector text. Finally it
        ''' decides whether the filter button may be used.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events stay suppressed while values and lists are assigned; the Finally block
                ' turns them back on even when a lookup throws a ScreenDataException.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first load resets the filters; later calls keep the user's current
                ' selections while the lists are reloaded.
                If Not _cfg.IsInitialised Then
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductID = Nothing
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
                    .IsActiveFilterCheckBox.IsChecked = False
                    .HasStockFilterCheckBox.IsChecked = False
                End If

                ' Each lookup list is fetched, checked and bound in turn; a failed fetch throws
                ' and skips every later step, including the button check after the Try.
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

                ' Applies only on a first load that was not spawned with call values; on a later
                ' refresh the user's checkbox states are left alone.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOrganicFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsBiodynamicFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsFineWineFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsSparklingFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVegetarianFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVeganFilterCheckBox.IsChecked = False

                FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
                If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
                .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

                FILTER_PANEL_DATA.SearchRegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM, False, False)
                .SearchRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SearchRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)

                ' Same first-load rule for the agency and Vindies checkboxes as for the product
                ' attribute checkboxes above.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVindiesFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False

                FILTER_PANEL_DATA.ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get()
                If Not FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False)
                .ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)

                FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
                If Not FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM, False, False)
                .ProductVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)

                FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get()
                If Not FILTER_PANEL_DATA.ColourID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
                .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)

                ' On a first load without spawn values, Active and Has Stock end up checked. On a
                ' spawned first load they stay unchecked from the reset block, because these lines
                ' are skipped.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasStockFilterCheckBox.IsChecked = True

                ' The category list is fetched only for a selected product type and is filtered by
                ' it. Without a type, the category is cleared and made read-only through its
                ' dependency permission.
                If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    DirectCast(.ProductCategoryIDFilterComboBox, BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    DirectCast(.ProductCategoryIDFilterComboBox, BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' Must run after the category step: a category cleared just above makes this take
                ' the Else branch. Clearing the product type therefore also clears and locks the
                ' sub-category.
                If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    DirectCast(.ProductSubCategoryIDFilterComboBox, BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    DirectCast(.ProductSubCategoryIDFilterComboBox, BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' Selectors hold display text only; these calls look it up from the stored
                ' ProductID and SupplierID while events are still suppressed.
                ProductIDFilterSelector_SetDisplayValue()
                SupplierIDFilterSelector_SetDisplayValue()

                Finally
                ' Always re-enables events, whether or not a lookup threw.
                WFSV.IsSuppressEvents = False
                End Try

                ' Runs after events are restored. The filter button becomes fully usable only when
                ' every numeric filter is within its bounds, and is disabled otherwise.
                If _cfg.DataBinder.Filters_IsValid() Then
                    DirectCast(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    DirectCast(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Checks the vintage, minimum strength and maximum strength boxes, each only against its
        ''' own MinValue and MaxValue. An empty box always passes.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim screenFields As Fields = _cfg.Fields

            ' The first out-of-range value returns False at once. If the vintage MinValue were
            ' 1900, a vintage of 1890 would fail here without checking the strength boxes.
            If screenFields.VintageFilterTextBox.Value IsNot Nothing AndAlso screenFields.VintageFilterTextBox.Value < screenFields.VintageFilterTextBox.MinValue Then
                Return False
            ElseIf screenFields.VintageFilterTextBox.Value IsNot Nothing AndAlso screenFields.VintageFilterTextBox.Value > screenFields.VintageFilterTextBox.MaxValue Then
                Return False
            ElseIf screenFields.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso screenFields.MinProductStrengthFilterTextBox.Value < screenFields.MinProductStrengthFilterTextBox.MinValue Then
                Return False
            ElseIf screenFields.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso screenFields.MinProductStrengthFilterTextBox.Value > screenFields.MinProductStrengthFilterTextBox.MaxValue Then
                Return False
            ElseIf screenFields.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso screenFields.MaxProductStrengthFilterTextBox.Value < screenFields.MaxProductStrengthFilterTextBox.MinValue Then
                Return False
            ElseIf screenFields.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso screenFields.MaxProductStrengthFilterTextBox.Value > screenFields.MaxProductStrengthFilterTextBox.MaxValue Then
                Return False
            Else
                ' Reached only when every non-empty box lies within its own range, bounds
                ' included.
                Return True
            End If
        End Function

        ''' <summary>
        ''' Turns the stored ProductID into the text shown on the product selector.
        ''' </summary>
        Public Sub ProductIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ProductID.HasValue Then
                    ' Searches by ProductID alone, with every other criterion passed as Nothing or
                    ' False, and casts the result to CacheItem.
                    Dim searchResult = CType(RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False), CacheItem)
                    ' The single-argument ScreenDataException is thrown here; inside
                    ' RefreshMainFilters the Finally still restores events.
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim table As DataTable = searchResult.Data

                    ' Shows the full product name from the first row returned. An empty result
                    ' clears the selector text while ProductID itself is kept.
                    If GeneralHelpers.IsNotEmpty(table) Then
                        .ProductIDFilterSelector.Value = table.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString()
                    Else
                        .ProductIDFilterSelector.Value = Nothing
                    End If
                Else
                    ' With no ProductID the selector text is cleared.
                    .ProductIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Turns the stored SupplierID into the text shown on the supplier selector, in the same
        ''' way as the product selector.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .SupplierID.HasValue Then
                    ' Searches by SupplierID alone and casts the result to CacheItem before
                    ' checking it.
                    Dim searchResult = CType(RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID), CacheItem)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim table As DataTable = searchResult.Data

                    ' Uses the supplier name from the first row returned; an empty result clears
                    ' the text but keeps SupplierID.
                    If GeneralHelpers.IsNotEmpty(table) Then
                        .SupplierIDFilterSelector.Value = table.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString()
                    Else
                        .SupplierIDFilterSelector.Value = Nothing
                    End If
                Else
                    ' With no SupplierID the selector text is cleared.
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub


#End Region


    End Class

End Namespace
