' Loads a filtered stock summary into the list grid, merges any pending error rows into it, and
' fills the filter panel's lookup combo boxes. Everything goes through the shared `_cfg.Fields`
' controls and the `Grid_DATA` and `FILTER_PANEL_DATA` cache items. `RefreshMainFilters` sets
' default or spawn-supplied filter values on first load, binds the lookup lists, and cascades
' product type into category and then subcategory. `Refresh_Grid` reads whatever the filter
' controls hold at call time, so its query reflects those filters only when it runs after them.
' The filter-panel button's state comes from `Filters_IsValid`, which checks the two order-number
' boxes against their bounds.
Namespace ClientStock.List

    ''' <summary>
    ''' Holds no data of its own beyond the configuration. Every method reads and writes the
    ''' screen's controls through `_cfg.Fields`.
    ''' </summary>
    Public Class DataBinder

#Region " Private Variables "

        ''' <summary>
        ''' Set once in the constructor. Gives access to the screen's fields, its initialisation
        ''' flag, its spawn parameters and its data binder.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Public Properties "

        Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The configuration must already expose its `Fields` before any refresh method is called,
        ''' because every method dereferences `_cfg.Fields` immediately.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

        End Sub

#End Region

#Region " Refresh Data "

        ''' <summary>
        ''' Runs the summary query with every filter control's current value and throws if the query
        ''' fails. It then appends the row-control columns, merges and clears the grid's pending
        ''' `ErrorData`, and hands the table to the grid. The error button's visibility and the
        ''' grid's `IsDirty` flag are set from the merge result.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                ' Set the Data property on the grid control (triggers a read from the database)
                Grid_DATA.CacheItem = _
                        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.Get(.DBSearchTextFilterTextBox.Value,
                                                             .ClientID,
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
                                                             .SalesOrderNoFilterTextBox.Value,
                                                             .IsNotWWAgencyFilterCheckBox.IsChecked.Value,
                                                             .IsWWAgencyFilterCheckBox.IsChecked.Value,
                                                             .IsVeganFilterCheckBox.IsChecked.Value,
                                                             .IsVegetarianFilterCheckBox.IsChecked.Value,
                                                             .IsNotWooCommerceFilterCheckBox.IsChecked.Value,
                                                             .IsWooCommerceFilterCheckBox.IsChecked.Value,
                                                             .IsNonZeroStockFilterCheckBox.IsChecked.Value)
                ' On failure the exception carries the failed cache item, and the grid keeps its
                ' previous data because nothing below has run.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' Apply the Permissions to the grid
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                ' Add Row Control columns to the data source
                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                ' These columns must be added before the error merge below. Error rows are copied
                ' in by `ItemArray`, which matches values by position, so `ErrorData` has to share
                ' this exact column order.
                With gridData
                    ' Through these defaults, each row from the database starts valid, not
                    ' deleted, unchanged, not flagged, with empty error text.
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' merge errors to data.
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                        ' for errors that have matched a row, update the row with the error details

                        Dim rowsNotFound As New List(Of String)
                        ' Each error row either becomes a new top row, overwrites the loaded row
                        ' with the same `SalesOrderLineID`, or is reported as unmatched.
                        For Each errorDataRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows

                            ' An error row with no `SalesOrderLineID` cannot be matched against
                            ' loaded rows, so it is shown as an extra row instead of being
                            ' discarded.
                            Dim salesOrderLineID As Int32? = errorDataRow.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                            If salesOrderLineID Is Nothing Then
                                ' shouldn't block, it should just add as normal row
                                Dim error_display_row As DataRow = .NewRow()
                                ' The copy is positional, so the error row's values, including its
                                ' error columns, land in the matching columns of the new row.
                                error_display_row.ItemArray = errorDataRow.ItemArray()
                                ' Each such row is inserted at index 0. Error rows A then B
                                ' without IDs therefore end up displayed as B above A.
                                .Rows.InsertAt(error_display_row, 0)
                            Else
                                ' A loaded row whose `SalesOrderLineID` is null compares as
                                ' `Nothing`, which the `Where` treats as no match. Only rows with
                                ' an equal ID are selected.
                                Dim ErrorDataLine = (From row As DataRow In .Rows
                                                     Where row.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = salesOrderLineID
                                                     Select row)

                                ' No loaded row carries this ID, so its error cannot be shown in
                                ' place and is collected for the message below.
                                If ErrorDataLine.Any = False Then

                                    'row no longer exists; no error

                                    Dim errorText As String = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Builds one entry per unmatched error: the `SalesOrderLineID`
                                    ' column name, a colon and the ID, then a line break, then the
                                    ' error text from its first `*` onward. For ID 42 and error
                                    ' text "Line *Qty too high", the part after the line break is
                                    ' "*Qty too high".
                                    rowsNotFound.Add(
                                        String.Format("{0}: {1}{2}{3}",
                                            Fields.Grid_Columns.SalesOrderLineID.ColumnName, salesOrderLineID,
                                            vbCrLf,
                                            errorText.Substring(errorText.IndexOf("*")) + vbCrLf & ""))

                                Else
                                    'row found, error relevant

                                    'copy error row from error data
                                    .Rows(.Rows.IndexOf(ErrorDataLine(0))).ItemArray = errorDataRow.ItemArray

                                End If

                            End If


                        Next


                        ' All unmatched errors are reported together in a single OK message box,
                        ' separated by line breaks.
                        If rowsNotFound.Count > 0 Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray)))
                        End If

                        ' Counts displayed errors as total minus unmatched, and rows without an ID
                        ' count as displayed. With 3 error rows and 1 unmatched, 3 > 1 makes the
                        ' button visible. With 2 error rows both unmatched, 2 > 2 fails and the
                        ' button is hidden.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > rowsNotFound.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
                        Else

                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
                        End If
                        ' The grid is marked dirty whenever error data was present, even if none
                        ' of it could be displayed.
                        _cfg.Fields.Grid.IsDirty = True

                    Else

                        ' With no pending errors the error button is hidden and the grid starts
                        ' clean.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
                        _cfg.Fields.Grid.IsDirty = False
                    End If
                    ' Cleared after merging so the same errors are not merged again on the next
                    ' refresh.
                    _cfg.Fields.Grid.ErrorData = Nothing

                    ' Refresh the grid
                    _cfg.Fields.Grid.RefreshGrid(gridData)

                End With

                ' Enable or disable controls based on the current rows visible.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " Refresh Main Filters "

        'Loads the data that is for list.
        Public Sub RefreshMainFilters()

            ' Sets filter defaults on first load, then binds each lookup combo box in turn. It
            ' applies spawn values, resolves the client and product selector captions, and finally
            ' enables or hides the filter button. Lookup failures throw `ScreenDataException`, and
            ' the `Try`/`Finally` below still re-enables events.
            With _cfg.Fields

                ' Events stay suppressed until the end of this method. A ScreenDataException
                ' thrown before then still resets IsSuppressEvents to False.
                GeneralSV.IsSuppressEvents = True
                Try

                ' On the first call, before the configuration is initialised, every filter value
                ' is cleared. Later calls keep whatever the user has chosen.
                If Not _cfg.IsInitialised Then

                    .DBSearchTextFilterTextBox.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .ClientID = Nothing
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
                    .FilterVarietyIDFilterComboBox.SelectedValue = Nothing
                    .ColourIDFilterComboBox.SelectedValue = Nothing
                    .SalesOrderNoFilterTextBox.Value = Nothing
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                    .IsWWAgencyFilterCheckBox.IsChecked = False
                    .IsNotWWAgencyFilterCheckBox.IsChecked = False
                    .IsWooCommerceFilterCheckBox.IsChecked = False
                    .IsNotWooCommerceFilterCheckBox.IsChecked = False
                    .IsNonZeroStockFilterCheckBox.IsChecked = False

                End If

                ' Every lookup below follows the same order: load into a `FILTER_PANEL_DATA` cache
                ' item, throw if it failed, then bind the data to its combo box by value and
                ' display field names.
                FILTER_PANEL_DATA.LocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(False, True, False, False, False, False, False, False)

                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                End If

                ' Bind the data to the LocationID Filter ComboBox.
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

                'Initialize the combobox
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get(False)

                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                End If

                'Binding the data to combobox.
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

                ' The defaults in these blocks apply only on the first load when the screen was
                ' opened without spawn values. With spawn values, the checkboxes keep the `False`
                ' set in the reset above.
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

                FILTER_PANEL_DATA.ProducerID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
                If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
                End If
                .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Common.DAL.Silos.Producer_List.Fields.PRODUCERID, Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)


                ' Region and variety are fetched with `Nothing` arguments and bound unfiltered.
                FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM)
                End If
                .FilterRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Data, Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)

                FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Get(Nothing)
                If Not FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM)
                End If
                .FilterVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM.Data, Common.DAL.Silos.Variety.Fields.VARIETYID, Common.DAL.Silos.Variety.Fields.VARIETYNAME)

                FILTER_PANEL_DATA.ColourID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.Get
                If Not FILTER_PANEL_DATA.ColourID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM)
                End If
                .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, Common.DAL.Silos.Colour.Fields.COLOURID, Common.DAL.Silos.Colour.Fields.COLOURNAME)

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsWWAgencyFilterCheckBox.IsChecked = False
                    End If
                End If

                ' Unlike the other checkboxes, this one defaults to checked on a first load
                ' without spawn values.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsNotWWAgencyFilterCheckBox.IsChecked = True
                    End If
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsWooCommerceFilterCheckBox.IsChecked = False
                    End If
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsNotWooCommerceFilterCheckBox.IsChecked = False
                    End If
                End If

                ' On first load the non-zero-stock filter is checked by default. When spawn values
                ' exist, it takes the spawned `IsNonZeroStock` setting instead.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsNonZeroStockFilterCheckBox.IsChecked = True
                    End If
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsNonZeroStockFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNonZeroStock
                    End If

                End If

                ' Categories depend on the selected product type. With a type chosen, the list is
                ' loaded for it and the box is made editable. Without one, the box is cleared and
                ' disabled.
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                    End If
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If


                ' A spawned `ProductID` replaces the `Nothing` set during the reset. It is applied
                ' only on the first load, so later refreshes keep the user's choice.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ProductID = _cfg.SpawnParameters.ProductID
                    End If
                End If

                ' Subcategories depend on the category. A missing product type clears the category
                ' at the step above, so the subcategory box is then cleared and disabled as well.
                If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                    End If
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

                ' The client and product filters hold only IDs, so these calls look up the names
                ' to display. They run inside the `Try`, so a failed lookup still re-enables
                ' events.
                ClientIDFilterSelector_SetDisplayValue()
                ProductIDFilterSelector_SetDisplayValue()

                Finally
                GeneralSV.IsSuppressEvents = False
                End Try

                ' Enable/Disable the Filter Button.
                If _cfg.DataBinder.Filters_IsValid() Then
                    ' Runs after events are re-enabled. A valid filter state makes the filter
                    ' button editable, and an invalid one hides it.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
                End If

            End With

        End Sub

#End Region

#Region " Check Filters For Validity "

        ''' <summary>
        ''' Returns `False` when either order-number box holds a value outside its inclusive
        ''' `MinValue`..`MaxValue` range, and returns `True` otherwise. An empty box always passes.
        ''' For example, with bounds 1 to 999999, the values 1 and 999999 pass while 0 fails.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing Then
                    If .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                        Return False
                    End If
                    If .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                        Return False
                    End If
                End If
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then
                    If .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                        Return False
                    End If
                    If .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                        Return False
                    End If
                End If
            End With
            Return True
        End Function

#End Region

        ''' <summary>
        ''' Shows the client name for the current `ClientID` by searching on that ID alone and
        ''' taking the name from the first result row. With no ID, or when the search returns no
        ''' rows, the selector's text is cleared. A failed search throws `ScreenDataException`.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    Dim dt As DataTable
                    Dim searchResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                    If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                    dt = searchResult.Data
                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                        ' If the search returns more than one row, only the first row's name is
                        ' shown.
                        .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
                    Else
                        .ClientIDFilterSelector.Value = Nothing
                    End If
                Else
                    .ClientIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub


        ''' <summary>
        ''' Shows the product's full name for the current `ProductID` by searching on that ID alone
        ''' and taking the first result row. With no ID, or when the search returns no rows, the
        ''' selector's text is cleared. A failed search throws `ScreenDataException`.
        ''' </summary>
        Public Sub ProductIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ProductID IsNot Nothing Then
                    Dim dt As DataTable
                    Dim searchResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                    If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                    dt = searchResult.Data
                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                        ' As with the client selector, only the first returned row's name is
                        ' shown.
                        .ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
                    Else
                        .ProductIDFilterSelector.Value = Nothing
                    End If
                Else
                    .ProductIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

    End Class

End Namespace
