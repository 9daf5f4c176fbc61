Imports CloudStreet
Imports QUAVIRA.Common

'''''''''''''''
'data binder '
'''''''''''''''
Namespace WineSearcherReport.List

    ''' <summary>
    ''' Loads the filter panel lists and the editable stock grid for one screen configuration.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' All fields, spawn parameters and the initialised state are read through this
        ''' configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Refresh_Grid tracks unsaved state on the grid's own IsDirty, not on this property.
        ''' </summary>
        Public Property IsDirty As Boolean

        Public Sub New(ByVal configuration As Configuration)
            ' A new binder starts with no pending changes.
            IsDirty = False

            'store configuration
            Me._cfg = configuration

        End Sub


        ''' <summary>
        ''' Reloads the grid from the database using the current filter panel values. It then lays
        ''' any error data from a failed save back over the results and clears that error data, so a
        ''' later refresh does not apply it again.
        ''' </summary>
        Public Sub Refresh_Grid()
            ' Every flag checkbox must hold True or False here, because IsChecked.Value is read
            ' for each one. A checkbox left at Nothing makes this call throw.
            With Me._cfg.Fields
                'call db
                Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.Get(.HasNoSellingPriceFilterCheckBox.IsChecked.Value, 
                                                                                             .HasSellingPriceFilterCheckBox.IsChecked.Value, 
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
                                                                                             .StockTypeIDFilterComboBox.SelectedValue,
                                                                                             .IsVeganFilterCheckBox.IsChecked.Value,
                                                                                             .IsVegetarianFilterCheckBox.IsChecked.Value)

                'check that the call succeeded
                If Not Grid_DATA.CacheItem.Success Then
                    ' Throwing before the grid is touched leaves the previous rows, error data and
                    ' permissions in place.
                    Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                End If

                'enforce bespoke grid column permissioning
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

                'get the datatable from the cacheitem
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                'add things to the datatable that we can't add in the silo or database
                dt.Columns.Add(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)).DefaultValue = True
                ' These state and error columns are not part of the query result, so they are
                ' added on every load before error rows are copied in.
                dt.Columns.Add(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)).DefaultValue = False
                dt.Columns.Add(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)).DefaultValue = False
                dt.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)).DefaultValue = False
                dt.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)).DefaultValue = ""

                ' Only created when error data exists. It collects the existing-row errors whose
                ' ProductID is no longer in the fresh results.
                Dim affectedRows As List(Of String)

                'if the grid is in an error state
                If .Grid.ErrorData Is Nothing = False Then

                    'record which rows we can't apply the error to
                    affectedRows = New List(Of String)

                    'loop through error data
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows

                        'read fields from the errorData row
                        Dim errorIDvalue As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)

                        'if the error row  is an existing row
                        If errorIDvalue.HasValue Then

                            'select row to apply the error data to
                            Dim rowCollection As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows.Cast(Of Object)()
                                                                           Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = errorIDvalue
                                                                           Select row
                            'is there a row in the grid to apply the error to?
                            If Not rowCollection.Any Then

                                'get error message
                                Dim errorMessage As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                'record it, we need to notify the user it can't be displayed
                                affectedRows.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {errorIDvalue}{vbNewLine}{If(errorMessage.Substring(errorMessage.IndexOf("*")) + vbNewLine, "")}")

                                'we can applythe error, modify that row
                            Else
                                ' Overwrites every value of the freshly loaded row with the error
                                ' row, so the user's unsaved edits and error text reappear.
                                ' ItemArray needs the error data to keep the same column layout as
                                ' dt, including the five columns added above.
                                dt.Rows(dt.Rows.IndexOf(rowCollection(0))).ItemArray = errorRow.ItemArray
                            End If

                            '1.3.11.006 | with moving and using the PKs only to generate some newly inserted rows (that may originally have been in EDIT mode)
                            'we have to reinstate new rows that exist in the error data but not in the binder's datatable (they should go back to edit mode)
                        Else

                            'add a newrow into the binder datatable at the top of the list, and press the new rows item array
                            Dim newRow As DataRow = dt.NewRow()
                            newRow.ItemArray = errorRow.ItemArray
                            ' Rows without a ProductID were never saved, so there is no fresh row
                            ' to match and they go back in as new rows at the top. Each insert
                            ' goes to index 0, so new error rows A then B end up displayed as B,
                            ' A.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    'notify user (if any rows could not be displayed)
                    If affectedRows.Count > 0 Then
                        ' Only error rows for existing products can be listed here. New rows are
                        ' always reinstated, so they never appear in this message.
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, affectedRows.ToArray)}")
                    End If

                    'adjust delete button permissions
                    If .Grid.ErrorData.Rows.Count > affectedRows.Count Then
                        ' The error button stays visible as read-only while at least one error row
                        ' could be shown. Reinstated new rows count as shown. With 3 error rows of
                        ' which 3 could not be placed, the counts are equal and the button is
                        ' disabled.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Reapplied error rows are still unsaved, so the grid keeps its dirty state
                    ' after the reload.
                    .Grid.IsDirty = True
                Else
                    'dont show delete buttons
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    ' With no error data the grid holds exactly what was just loaded, so nothing
                    ' is pending.
                    .Grid.IsDirty = False
                End If

                'cleardown error table
                .Grid.ErrorData = Nothing

                'refresh grid
                .Grid.RefreshGrid(dt)

                'reapply permissions
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        '''
        ''' Refreshes the main filter (panel) fields.
        '''
        Public Sub RefreshMainFilters()
            'get subclasses 
            With Me._cfg.Fields

                'set ddls sourcing from db
                'stop the ddls filtering etc
                WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                'to initialise, set dependent valuemember/ids etc to null.(if we are initialising)
                If Not Me._cfg.IsInitialised Then

                    'ProductTypeID
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing

                    'ProductCategoryID
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

                    'ProductSubCategoryID
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

                    '     IsOrganic  - default to False (we are not opening a spawned item)
                    .IsOrganicFilterCheckBox.IsChecked = False
                    ' The flags are reset here so that Refresh_Grid, which reads IsChecked.Value,
                    ' always has a False rather than Nothing on first load.
                    .IsBiodynamicFilterCheckBox.IsChecked = False
                    .IsFineWineFilterCheckBox.IsChecked = False
                    .IsSparklingFilterCheckBox.IsChecked = False
                    .IsVegetarianFilterCheckBox.IsChecked = False
                    .IsVeganFilterCheckBox.IsChecked = False

                    'ProducerID
                    .ProducerIDFilterComboBox.SelectedValue = Nothing

                    'LocationID
                    .LocationIDFilterComboBox.SelectedValue = Nothing

                    'ProductId
                    .ProductID = Nothing

                    'StockTypeID
                    .StockTypeIDFilterComboBox.SelectedValue = Nothing

                    'HasSellingPrice
                    .HasSellingPriceFilterCheckBox.IsChecked = False
                    ' Both selling price flags start False, so the first load is not limited by
                    ' selling price.
                    .HasNoSellingPriceFilterCheckBox.IsChecked = False
                End If

                'filter panel data
                '........................
                '   ProductTypeID
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get()

                'check for error
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                End If

                'set control source
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

                'if we have no spawn values, these are nulls that need to get coalesced
                'if IsOrganic is null then set to false
                If Not Me._cfg.IsInitialised Then
                    ' These later resets repeat the defaults only when the screen was not opened
                    ' with spawn values, so spawn values are not overwritten on first load.
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsOrganicFilterCheckBox.IsChecked = False
                    End If
                End If

                'if IsBiodynamic is null then set to false
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsBiodynamicFilterCheckBox.IsChecked = False
                    End If
                End If

                'if IsFineWine is null then set to false
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsFineWineFilterCheckBox.IsChecked = False
                    End If
                End If

                'if IsSparkling is null then set to false
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsSparklingFilterCheckBox.IsChecked = False
                    End If
                End If

                'if IsVegetarian is null then set to false
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsVegetarianFilterCheckBox.IsChecked = False
                    End If
                End If

                'if IsVegan is null then set to false
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsVeganFilterCheckBox.IsChecked = False
                    End If
                End If

                '........................
                '   ProducerID
                FILTER_PANEL_DATA.ProducerID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.Get()

                'check for error
                If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
                End If

                'set control source
                .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Common.DAL.Silos.Producer_List.Fields.PRODUCERID, Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)


                '........................
                '   locationID
                FILTER_PANEL_DATA.LocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)

                'check for error
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                End If

                'set control source
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

                '........................
                '   stockTypeID
                FILTER_PANEL_DATA.StockTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.Get(False, True, False, Nothing, True, False)

                'check for error
                If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM)
                End If

                'set control source
                .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, Common.DAL.Silos.StockType.Fields.STOCKTYPEID, Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)

                'if HasSellingPrice is null then set to False
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .HasSellingPriceFilterCheckBox.IsChecked = False
                    End If
                End If

                '   HasNoSellingPrice - to display all products without selling price (so they can be selected and sell prices added)
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then
                        .HasNoSellingPriceFilterCheckBox.IsChecked = False
                    End If
                End If

                '....................................
                'hydrate dependent dropdowns

                '   ProductCategoryID
                If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then

                    'its a start selector so allow inactives, its a load selector so do not filter inactives
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)

                    'check for error
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                        ' A failure here stops the method before the sub-category list and the
                        ' product display are refreshed.
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                    End If

                    'set control source
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)

                    'successfully executed, set the permission to "available
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else

                    're-enter dependent control
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

                    'hide dependent
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                End If

                '   ProductSubCategoryID
                If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then

                    'its a start selector so allow inactives, its a load selector so do not filter inactives
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue)

                    'check for error
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                        ' The category combo is set or cleared above before this check runs.
                        ' Clearing the product type therefore also clears and locks the
                        ' sub-category in the same pass.
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                    End If

                    'set control source
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)

                    'successfully executed, set the permission to "available
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else

                    're-enter dependent control
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

                    'hide dependent
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                End If

                'Callout to getProductID based on the earlier valuemember so it can be displayed if valuemember existed.
                'therefore do this after setting the dependent ddls,
                ProductIDFilterSelector_SetDisplayValue()

                Finally
                'ensure load doesn't throw 50 events
                WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                'enable filterbutton according to input state
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Filters_IsValid always returns True, so the filter button always ends up
                    ' editable.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

            End With
        End Sub


        ''' <summary>
        ''' Always returns True, and no filter combination is rejected.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With Me._cfg.Fields

                Return True
            End With
        End Function


        'call out to the proces that sets the value/display of the intID/AutoComplete search box
        Public Sub ProductIDFilterSelector_SetDisplayValue()

            ' Runs after the dependent combos are rebuilt, so the product display is set against
            ' the current lists.
            With Me._cfg.Fields

                'if the 'control' has an ID
                If .ProductID.HasValue Then

                    'call lookup process
                    Dim searchResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.Get(ProductID:=.ProductID)
                    If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                    Dim data As DataTable = searchResult.Data

                    'if we have data, there can only be one record at the top for start selectors
                    If Common.Helpers.GeneralHelpers.IsNotEmpty(data) Then

                        'set text to produce's value
                        .ProductIDFilterSelector.Value = data.Rows(0).Field(Of String)(Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString()
                    Else

                        'we are in an error state, force null
                        .ProductIDFilterSelector.Value = Nothing
                    End If

                Else
                    'we have no id, force null
                    .ProductIDFilterSelector.Value = Nothing
                End If

            End With
        End Sub
    End Class


End Namespace
