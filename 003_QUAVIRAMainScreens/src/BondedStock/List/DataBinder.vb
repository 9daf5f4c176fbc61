' Loads the bonded stock purchase summary grid and manages its filter panel, reading controls and
' state through the shared configuration's Fields, IsInitialised and SpawnParameters.
' RefreshMainFilters fills each filter list from the data layer, clears values on first open or
' takes them from spawn parameters, and then enables the filter button only when Filters_IsValid
' passes. Refresh_Grid sends the current filter values to the purchase summary query, adds
' validation columns to the result, merges back any error rows the grid still holds, and rebinds.
' Filters_IsValid checks numeric ranges first and then defers to Filters_IsSelected, which also
' writes the validation caption.
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BondedStock.List

    Partial Public Class DataBinder

#Region " Fields "

        ''' <summary>
        ''' Shared configuration that every method reads its controls, initialisation flag and spawn
        ''' parameters from.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

        Public Property [IsDirty]() As Boolean = False

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Every method dereferences _cfg.Fields, so the configuration passed here must already
        ''' carry its Fields before any method of this binder runs.
        ''' </summary>
        Public Sub New([configuration] As Configuration)
            _cfg = [configuration]
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Rebuilds the grid from the server using the current filter control values, then
        ''' re-applies any pending error rows so the user sees the same error state after a refresh
        ''' as after a failed commit.
        ''' </summary>
        Public Sub [Refresh_Grid]()
            ' The Get arguments are positional, so their order here must match the purchase
            ' summary query's parameter order exactly; swapping two filters of the same type would
            ' compile but filter on the wrong column.
            With _cfg.Fields
                ' Get the grid data..
                Grid_DATA.CacheItem = RENNONOR _
                    .DataLayer _
                    .BondedStockPurchaseSummary _
                    .Get(
                        .DBSearchTextFilterTextBox.Value,
                        .ColourIDFilterComboBox.SelectedValue,
                        .FilterRegionIDFilterComboBox.SelectedValue,
                        .FilterVarietyIDFilterComboBox.SelectedValue,
                        .IsBiodynamicFilterCheckBox.IsChecked.Value,
                        .IsFineWineFilterCheckBox.IsChecked.Value,
                        .IsOrganicFilterCheckBox.IsChecked.Value,
                        .IsSparklingFilterCheckBox.IsChecked.Value,
                        .LocationIDFilterComboBox.SelectedValue,
                        .ProducerIDFilterComboBox.SelectedValue,
                        .ProductCategoryIDFilterComboBox.SelectedValue,
                        .ProductID,
                        .ProductSubCategoryIDFilterComboBox.SelectedValue,
                        .ProductTypeIDFilterComboBox.SelectedValue,
                        .PurchaseOrderNoFilterTextBox.Value,
                        .SupplierID,
                        .VintageFilterTextBox.Value,
                        .IsVeganFilterCheckBox.IsChecked.Value,
                        .IsVegetarianFilterCheckBox.IsChecked.Value,
                        .IsAgencyFilterCheckBox.IsChecked.Value,
                        .IsVindiesFilterCheckBox.IsChecked.Value,
                        .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value,
                        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
                        .IsNonZeroStockFilterCheckBox.IsChecked.Value
                    )
                ' A failed fetch throws before the grid, its error data or its dirty flag are
                ' touched, so the previous display stays as it was.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                ' The grid's runtime permission is set to Edit here but takes effect only when
                ' ApplyPermissionType runs after binding.
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                ' Create a valid data table without worrying about invalid columns etc..
                Dim workingTable As DataTable = Grid_DATA.CacheItem.Data

                ' Ensure the properties table has the validation columns we need on it..
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' These five columns are appended after the query's own columns, so any row copied
                ' in by ItemArray must share this exact column count and order.
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' If there are any rows with server error data, add them back into the grid table..
                ' Errors are always displayed in a top precedence order. So any additional errors will override any previous errors.
                If .Grid.ErrorData IsNot Nothing Then
                    ' Collects one message per error row whose purchase order line is no longer in
                    ' the fresh data, so they can be reported together after the loop.
                    Dim confirmationMessageCollection As New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows

                        ' Had to use a different way of searching the grid as the reader said could not find PurchaseOrderLineID
                        Dim rowPurchaseOrderLineID As Nullable(Of Integer) = errorRow.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName)

                        ' Rows with an ID were existing lines when the error occurred; rows
                        ' without one were new rows the user added.
                        If rowPurchaseOrderLineID.HasValue Then

                            ' Linear scan by PurchaseOrderLineID; because Nullable equality yields
                            ' Nothing when either side is Nothing, grid rows with no ID never
                            ' match.
                            Dim gridRows As IEnumerable(Of DataRow) =
                                From row As DataRow In workingTable.Rows.Cast(Of Object).Select(Function(row) CType(row, DataRow))
                                Where row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) = rowPurchaseOrderLineID
                                Select row

                            ' No match means the line has gone from the server result since the
                            ' error was recorded, so the error can't be shown in the grid and is
                            ' listed in the message instead.
                            If Not gridRows.Any Then
                                ' Collect all the rows that no longer exist so we can shown to user as messagebox optional display message.
                                Dim error_MESSAGE As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Builds the ID line followed by the error text from its first
                                ' asterisk onward, e.g. ID 42 with text "Qty *must be positive"
                                ' gives "PurchaseOrderLineID: 42", a line break, then "*must be
                                ' positive".
                                confirmationMessageCollection.Add($"{Fields.Grid_Columns.PurchaseOrderLineID.ColumnName}: {rowPurchaseOrderLineID}{vbCrLf}{If(error_MESSAGE.Substring(error_MESSAGE.IndexOf("*")) & vbCrLf, "")}")
                            Else
                                ' Got one so we are going to update its' flags..

                                ' These are necessary so we show the same error information irrespective of whether the data has just been
                                ' retrieved from the server or has been retrieved locally and is being committed by the user once more. 
                                Dim [index] As Integer = workingTable.Rows.IndexOf(gridRows(0))
                                ' Overwrites the whole fresh row with the error row's values,
                                ' including IsValid, ErrorFlag and ErrorText, so the user's
                                ' unsaved edits replace the server values; only the first match is
                                ' updated.
                                workingTable.Rows([index]).ItemArray = errorRow.ItemArray

                            End If

                        Else
                            ' There is no PK, therefore is Added Row that has failed validation.
                            ' Insert a dummy row but give it the exact same data points as the
                            ' error row. Doing so means the user only needs to edit the row in the 
                            ' grid and it will automatically remove the dummy row / error flag on that row.
                            Dim newRow As DataRow = workingTable.NewRow()
                            ' Copies every value, including the flags, so the re-inserted added
                            ' row keeps its error marking until the user edits it.
                            newRow.ItemArray = errorRow.ItemArray
                            ' Each added row is inserted at the top, so several of them end up in
                            ' reverse order: error rows A then B give B at index 0 and A at index
                            ' 1.
                            workingTable.Rows.InsertAt(newRow, 0)

                        End If

                    Next
                    ' Optionally display a message listing the rows that were no longer able to be displayed on form as they no longer exist.
                    If confirmationMessageCollection.Count > 0 Then
                        ' Shown once after all error rows are processed, and only when at least
                        ' one error row could not be placed in the grid.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
                            $"Rows affected:{vbCrLf}{vbCrLf}" &
                            $"{String.Join(vbCrLf, confirmationMessageCollection.ToArray)}", False)
                    End If
                    ' The button stays visible while at least one error row was placed in the
                    ' grid: 3 error rows with 1 orphan gives 3 > 1, so Modal; 3 rows with 3
                    ' orphans gives 3 > 3 false, so Hidden, yet the grid is still marked dirty
                    ' below.
                    If .Grid.ErrorData.Rows.Count > confirmationMessageCollection.Count Then
                        ' Triggers the VALIDATE button to display..
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Modal
                    Else
                        ' Because no errors, now the VALIDATION Button needs to be hidden if problem has been resolved.. 
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' Error rows have been put back into the grid, so this screen is still dirty.
                    .Grid.IsDirty = True
                Else
                    ' Because no errors, now the VALIDATION Button needs to be hidden if problem has been resolved.. 
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    ' This screen is no longer dirty.
                    .Grid.IsDirty = False
                End If
                ' Having updated the datasource removed error data.
                .Grid.ErrorData = Nothing

                ' Data-bind..
                .Grid.RefreshGrid(workingTable, Nothing)
                ' Applies the Edit runtime permission and the error button's design permission set
                ' above, after the new table is bound.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds every filter list and sets filter values according to state: on first open (not
        ''' IsInitialised) values are cleared and then spawn parameters applied if present; once
        ''' initialised, current values are kept and only the lists are reloaded.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Held True while filter controls are rewritten; the Finally below restores it to
                ' False even when a ScreenDataException escapes mid-way.
                IsSuppressEvents = True
                Try

                ' Reset filter values to default...
                If Not _cfg.IsInitialised Then

                    ' First-open reset of every filter, done before any list is loaded so later
                    ' dependency checks on product type and category see empty values.
                    .DBSearchTextFilterTextBox.Value = Nothing

                    .LocationIDFilterComboBox.SelectedValue = Nothing

                    .ProductID = Nothing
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
                    .FilterRegionIDFilterComboBox.SelectedValue = Nothing
                    .ColourIDFilterComboBox.SelectedValue = Nothing

                    .SupplierID = Nothing

                    .IsAgencyFilterCheckBox.IsChecked = False
                    .IsVindiesFilterCheckBox.IsChecked = False
                    .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                    .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False

                    .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
                    .VintageFilterTextBox.Value = Nothing
                    .PurchaseOrderNoFilterTextBox.Value = Nothing

                    .IsNonZeroStockFilterCheckBox.IsChecked = False

                End If

                ' Filter by location
                FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, True, False, False, False, False, False, False)
                ' Each list load follows the same pattern: a failed fetch throws
                ' ScreenDataException and stops the remaining filters from loading.
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
                End If

                ' The spawn LocationID is applied only after Initialize has loaded the location
                ' list, and only on first open.
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                    End If
                End If

                ' Filter by Product Type...
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
                End If
                ' Product types are loaded before the category check further down, which depends
                ' on the selected product type.
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

                ' Runs only on first open without spawn parameters, where the checkbox was already
                ' cleared above; with spawn parameters its first-open value stays as set by the
                ' reset.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOrganicFilterCheckBox.IsChecked = False

                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsBiodynamicFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsFineWineFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsSparklingFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVegetarianFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVeganFilterCheckBox.IsChecked = False

                ' Filter by Producer...
                FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
                If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
                End If
                .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

                ' Filter by Region...
                FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM, False, False)
                End If
                .FilterRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)

                ' Filter by colour...
                FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get
                If Not FILTER_PANEL_DATA.ColourID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
                End If

                ' Colour and variety field constants are fully qualified through Common.DAL.Silos.
                .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, Common.DAL.Silos.Colour.Fields.COLOURID, Common.DAL.Silos.Colour.Fields.COLOURNAME)

                ' Filter by agencies..
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyFilterCheckBox.IsChecked = False
                ' Same first-open, non-spawn condition as the dietary checkboxes above.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVindiesFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False

                ' Filter by Variety...
                FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
                If Not FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM, False, False)
                End If
                .FilterVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM.Data, Common.DAL.Silos.Variety.Fields.VARIETYID, Common.DAL.Silos.Variety.Fields.VARIETYNAME)

                ' On first open the non-zero stock checkbox ends up checked when there is no spawn
                ' call, or set to the spawn value otherwise; the False from the reset above is
                ' overridden either way.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' Filter by zero value...
                        .IsNonZeroStockFilterCheckBox.IsChecked = True
                    End If
                    ' When initialised, neither branch runs and the user's current choice is left
                    ' unchanged.
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' Filter by SpawnCall value..
                        .IsNonZeroStockFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNonZeroStock
                    End If
                End If


                ' Filter by Product Category...
                If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
                    ' Categories are fetched filtered by the selected product type, so a category
                    ' list only exists when a type is chosen.
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
                    End If

                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    ' Enables the category combo as a dependent control once its parent type has a
                    ' value.
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                Else
                    ' With no type selected the category is cleared and made Modal; on first open
                    ' this branch always runs because the type was just reset.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal

                End If

                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' Spawn ProductID is set before the display value lookup below so the
                        ' selector shows the spawned product's name.
                        .ProductID = _cfg.SpawnParameters.ProductID
                    End If
                End If

                ' Filter by Product SubCategory...
                If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
                    ' Uses the category value as it stands after the branch above, so clearing the
                    ' category there also clears and locks the subcategory here.
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
                    End If
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                Else
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal

                End If

                ' Both lookups run last so they see ProductID and SupplierID after any reset or
                ' spawn assignment.
                ProductIDFilterSelector_SetDisplayValue()
                SupplierIDFilterSelector_SetDisplayValue()

                Finally
                IsSuppressEvents = False
                End Try

                ' Evaluated after events are re-enabled; it also updates the validation caption
                ' through Filters_IsSelected when the range checks pass.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With
        End Sub

        ''' <summary>
        ''' Returns False on the first range violation, so Filters_IsSelected is reached and the
        ''' validation caption updated only when vintage and purchase order number are empty or
        ''' within their limits.
        ''' </summary>
        Public Function [Filters_IsValid]() As Boolean
            With _cfg.Fields

                ' Vintage ..
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                    ' A vintage below the text box's MinValue fails immediately, leaving the
                    ' validation caption as it was.
                    Return False
                End If
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                    Return False
                End If

                ' Purchase Order No ..
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                    ' Purchase order number uses the same bounds rule as vintage, against its own
                    ' text box's MinValue and MaxValue.
                    Return False
                End If
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                    Return False
                End If

                ' IsSelected is complex check..
                If Not Filters_IsSelected() Then Return False

                ' Reached only when ranges pass and at least one filter is set.
                Return True

            End With
        End Function

        ''' <summary>
        ''' Shows the product's full name for the selected ProductID by running a product search
        ''' keyed only on that ID; when there is no ID or no row comes back, the selector is
        ''' cleared.
        ''' </summary>
        Public Sub [ProductIDFilterSelector_SetDisplayValue]()

            With _cfg.Fields

                ' Update the filter display value for product ID..
                If .ProductID.HasValue Then

                    ' The result is cast to CacheItem and its Data used directly; only the first
                    ' row is read.
                    Dim item As DataTable = CType(RENNONOR _
                        .DataLayer _
                        .Product_Search _
                        .Get(
                            Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False,
                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                            False, False, False, False
                            ), CacheItem).Data

                    If IsNotEmpty(item) Then
                        ' Takes the full name from the first returned row.
                        .ProductIDFilterSelector.Value = item.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString
                    Else
                        .ProductIDFilterSelector.Value = Nothing
                    End If
                Else
                    .ProductIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

        Public Sub [SupplierIDFilterSelector_SetDisplayValue]()

            With _cfg.Fields

                ' Update the filter display value for Supplier ID..
                If .SupplierID.HasValue Then

                    ' Supplier search keyed only on SupplierID, mirroring the product lookup
                    ' above.
                    Dim item As DataTable = CType(RENNONOR _
                        .DataLayer _
                        .Supplier_Search _
                        .Get(
                            Nothing, False,
                            .SupplierID
                            ), CacheItem).Data

                    If IsNotEmpty(item) Then
                        ' Displays the supplier name from the first returned row; no row or no ID
                        ' leaves the selector cleared.
                        .SupplierIDFilterSelector.Value = item.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
                    Else
                        .SupplierIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

#End Region


      ''' <summary>
      ''' True when at least one filter is set.
      ''' </summary>
      Public Function Filters_IsSelected() As Boolean
        ' The caption is cleared first and only set again when no filter is found, so a True
        ' result always leaves it empty.
        Dim f As Fields = _cfg.Fields
        f.Filter_ValidationLabel.Caption = ""
        ' Returns on the first filter that has a value; order affects only speed, not the result.
        If f.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
        If f.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductID IsNot Nothing Then Return True
        If f.ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        ' IsChecked = True yields Nothing for an unset checkbox, which If treats as False, so only
        ' an explicit check counts.
        If f.IsOrganicFilterCheckBox.IsChecked = True Then Return True
        If f.IsBiodynamicFilterCheckBox.IsChecked = True Then Return True
        If f.IsFineWineFilterCheckBox.IsChecked = True Then Return True
        If f.IsSparklingFilterCheckBox.IsChecked = True Then Return True
        If f.IsVegetarianFilterCheckBox.IsChecked = True Then Return True
        If f.IsVeganFilterCheckBox.IsChecked = True Then Return True
        If f.ProducerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.FilterRegionIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ColourIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.SupplierID IsNot Nothing Then Return True
        If f.IsAgencyFilterCheckBox.IsChecked = True Then Return True
        If f.IsVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.IsAgencyOrVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.FilterVarietyIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.VintageFilterTextBox.Value IsNot Nothing Then Return True
        ' On a first open without spawn parameters this checkbox is set True by
        ' RefreshMainFilters, so that default alone satisfies this check.
        If f.IsNonZeroStockFilterCheckBox.IsChecked = True Then Return True
        If f.PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then Return True
        ' Reached only when every filter above is empty or unchecked.
        f.Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End Function

    End Class

End Namespace
