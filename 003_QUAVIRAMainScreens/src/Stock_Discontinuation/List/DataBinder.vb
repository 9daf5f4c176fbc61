Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Stock_Discontinuation.List
Partial Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False


    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Refresh Grid"

    ''' <summary>
    ''' Reloads the grid from the current filters and merges back any rows that failed the last
    ''' save.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields

            '=====================================================
            'download cacheitem
            GRID_DATA.CacheItem = RENNONOR.DataLayer.Movement_DiscontinuationStock.Get(
                CType(.DBSearchTextFilterTextBox.Value, String),
                .ColourIDFilterComboBox.SelectedValue,
                .FilterRegionIDFilterComboBox.SelectedValue,
                .IsBiodynamicFilterCheckBox.IsChecked.Value,
                .IsFineWineFilterCheckBox.IsChecked.Value,
                .IsOrganicFilterCheckBox.IsChecked.Value,
                .IsSparklingFilterCheckBox.IsChecked.Value,
                .ProducerIDFilterComboBox.SelectedValue,
                .ProductCategoryIDFilterComboBox.SelectedValue,
                .ProductSubCategoryIDFilterComboBox.SelectedValue,
                .ProductTypeIDFilterComboBox.SelectedValue,
                .ProductVarietyIDFilterComboBox.SelectedValue,
                .SupplierID,
                .VintageFilterTextBox.Value,
                .IsVeganFilterCheckBox.IsChecked.Value,
                .IsVegetarianFilterCheckBox.IsChecked.Value
                )

            '=====================================================
            'validation on the data layer returning something
            If Not GRID_DATA.CacheItem.Success Then
                ' Throwing here leaves the grid, its columns and ErrorData untouched.
                Throw New Common.Structures.ScreenDataException(GRID_DATA.CacheItem, False, False)
            End If

            '=====================================================
            ''set permission used after refresh
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.WithExceptions

            '=====================================================
            'add columns to datatable
            Dim data As DataTable = GRID_DATA.CacheItem.Data
            ' Columns added to a table that already has rows give those rows the DefaultValue, so
            ' every fetched row starts valid, not deleted, unchanged and error free. These five
            ' columns must exist before error rows are merged below, or the error rows' ItemArray
            ' would not line up.
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})     'row is still available after refreshing the grid
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'row still needs to be deleted (save pending) 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'cell has been modified and not saved yet  
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'error occured when an attempt to save was made  
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})    'error text that was from an attempt to save  

            ' A non-null ErrorData means the last save left failed rows that must be shown again
            ' after the reload.
            If .Grid.ErrorData IsNot Nothing Then

                'NOTES:
                'if user hasnt refreshed the grid, any rows that has errors on the grid has the users modification, and could be deleted in the base table.
                'as a result we need to keep track any rows that no longer exist, these errors are displayed in a messagebox
                'that occurs after the grid is refreshed.

                Dim lst As New List(Of String)

                For Each errorRow As DataRow In .Grid.ErrorData.Rows

                    ' A null ProductID marks a row the user added that was never saved, so there
                    ' is no database row to match it against.
                    Dim ProductID As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName)


                    If ProductID.HasValue Then

                        ' Nullable "=" gives Nothing for rows with a null ProductID, and Where
                        ' treats that as no match.
                        Dim tr = From row As DataRow In data.Rows
                                 Where row.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName) = ProductID
                                 Select row

                        'If the row no longer exist (deleted by another user)
                        If Not tr.Any Then
                            ' The stored error text must contain a "*". Only the part from the
                            ' first "*" onward is listed, and with no "*" IndexOf gives -1 and
                            ' Substring(-1) throws.
                            Dim errorRowText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            lst.Add(Fields.Grid_Columns.ProductID.ColumnName & ": " & ProductID & vbCrLf &
                                  errorRowText.Substring(errorRowText.IndexOf("*")) & vbCrLf & "")
                        Else
                            'we know the row still exists in the table

                            'replace the datarow thats on screen with the errorrow 
                            'this replaces what the user has entered over everything
                            'this means that the user self solves their issue.

                            'We cellularly update it
                            'as there is the problem that if we import rows, other rows on screen errors disappear.

                            Dim index = data.Rows.IndexOf(tr(0))
                            ' The error row's values overwrite the freshly loaded row, so the
                            ' user's unsaved edits and the error flag and text win over the
                            ' database copy. This assumes ErrorData has the same columns in the
                            ' same order as data: it is cloned from Grid.Data at save, and the
                            ' five status columns are added above before this runs.
                            data.Rows(index).ItemArray = errorRow.ItemArray

                        End If
                    Else
                        'replace the datarow that was a new row that user had added

                        'we create a new row that was inserted but willnever be valid
                        Dim InValidRow = data.NewRow
                        InValidRow.ItemArray = errorRow.ItemArray
                        ' Unsaved new rows go back in at the top, where the user sees them first.
                        ' They never match a fetched row, so the only way to keep them is to
                        ' re-insert them.
                        data.Rows.InsertAt(InValidRow, 0)
                    End If
                Next

                ' Only error rows whose product is no longer returned are listed here. The rest
                ' are shown on the grid.
                If lst.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, lst.ToArray)}", False)
                End If

                ' The error column is shown read-only only when at least one error row landed on
                ' the grid. For example, 3 error rows of which 3 vanished gives 3 > 3 = False, so
                ' the column is hidden.
                If .Grid.ErrorData.Rows.Count > lst.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
                End If

                ' Keep the grid dirty so the restored edits can be saved again without retyping
                ' them.
                .Grid.IsDirty = True
            Else

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
                .Grid.IsDirty = False

            End If

            ' Clear the errors once they are merged, so the next refresh does not apply them
            ' again. Grid_Save builds a new ErrorData when a save fails.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(data, Nothing)

            '-------------------------------------------
            'uses the permisison handling
            .Grid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region "Filter Combobox Init"

    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Events stay suppressed while the filter values and combo lists are reset, so these
            ' changes do not fire the screens' change handlers.
            WFSV.IsSuppressEvents = True
            Try

            '-------------------------------------------
            'Clear filter values only if it is the first time the screen is opened for this session
            If Not _cfg.IsInitialised Then
                .DBSearchTextFilterTextBox.Value = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .IsOrganicFilterCheckBox.IsChecked = False
                .IsBiodynamicFilterCheckBox.IsChecked = False
                .IsWWBottlingFilterCheckBox.IsChecked = False
                .IsFineWineFilterCheckBox.IsChecked = False
                .IsSparklingFilterCheckBox.IsChecked = False
                .IsVegetarianFilterCheckBox.IsChecked = False
                .IsVeganFilterCheckBox.IsChecked = False
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .FilterRegionIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .ProductVarietyIDFilterComboBox.SelectedValue = Nothing
                .ColourIDFilterComboBox.SelectedValue = Nothing
                .VintageFilterTextBox.Value = Nothing
            End If

            'PROD_TYPE
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
            End If
            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
            'CATEGORY
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
            End If
            .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
            'SUBCATEGORY
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
            End If
            .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)

            'CHECKBOXES
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsOrganicFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsBiodynamicFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsWWBottlingFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsFineWineFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsSparklingFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsVegetarianFilterCheckBox.IsChecked = False
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsVeganFilterCheckBox.IsChecked = False
            End If

            'PRODUCER
            FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
            If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
            End If
            .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Common.DAL.Silos.Producer_List.Fields.PRODUCERID, Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)
            'REGION
            FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM, False, False)
            End If
            .FilterRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Data, Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)
            'VARIETY
            FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
            If Not FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM, False, False)
            End If
            .ProductVarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM.Data, Common.DAL.Silos.Variety.Fields.VARIETYID, Common.DAL.Silos.Variety.Fields.VARIETYNAME)
            'COLOUR
            FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get
            If Not FILTER_PANEL_DATA.ColourID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
            End If
            .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, Common.DAL.Silos.Colour.Fields.COLOURID, Common.DAL.Silos.Colour.Fields.COLOURNAME)


            '-------------------------------------------
            'this code acts both to set the suppliername and checks the supplier hasnt been deleted
            'as well as displaying the name
            SupplierIDFilterSelector_SetDisplayValue()



            Finally
            WFSV.IsSuppressEvents = False
            End Try

            '=====================================================
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
            End If
        End With

    End Sub

#End Region

#Region "Grid Save"

    ''' <summary>
    ''' Returns True if Saving successful
    ''' </summary>
    Public Function Grid_Save() As Boolean
        ' When the grid is not dirty nothing is saved, and the result comes from IsSuccess as it
        ' stands.
        With _cfg.Fields
            'Only save if the grid is dirty
            If .Grid.IsDirty Then

                'NOTES:
                'get all "successes" because we are saving, all existing errors are replaced by the end user "showing" the current value
                'we deal with row errors during the grid refresh proc
                'this sub updates grid row errors.

                '=====================================================
                'set up counters and other grid save logic
                .Grid.ResetCounts()

                'only rows that have changed and are not flagged as deleted are saved
                For Each changedRow As DataRow In From row In .Grid.Data.AsEnumerable
                                                  Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                                        Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                  Select row

                    '-------------------------------------------
                    'generated stored procedure have tendency to successfully update, adjust the code below depending on the usage

                    Dim procResult = RENNONOR.DataLayer.Product.Save(
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.COLOURID),
                        changedRow.Field(Of Boolean?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.ISACTIVE).GetValueOrDefault,
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCERID),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTCATEGORYID),
                        changedRow.Field(Of String)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTCODE),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTID),
                        changedRow.Field(Of String)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTNAME),
                        changedRow.Field(Of Decimal?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTSTRENGTH),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTSUBCATEGORYID),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTTYPEID),
                        changedRow.Field(Of Decimal?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTVOLUME),
                        changedRow.Field(Of Decimal?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.PRODUCTWEIGHT),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.REGIONID),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.VATTYPEID),
                        changedRow.Field(Of Int32?)(Common.DAL.Silos.Movement_DiscontinuationStock.Fields.VINTAGE))

                    ' Only non-validation failures are logged. Validation failures are reported to
                    ' the user on the row through the error text.
                    If Not procResult.Success Then
                        If procResult.IsNotValidation Then
                            MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Discontinuation\Stock_Discontinuation.List\DataBinder.vb", "Grid_Save")
                        End If

                        ' Set the error text and flag before ImportRow below, so the copy kept in
                        ' ErrorData carries them and Refresh_Grid can put them back on screen.
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        '-------------------------------------------
                        'When the save is not successful we track the error in the errordata and errortext columns
                        '- errorflag is for the back color of errorrows

                        If .Grid.ErrorData Is Nothing Then
                            ' Clone copies only the schema, so ErrorData starts empty and collects
                            ' just the rows that failed in this save.
                            .Grid.ErrorData = .Grid.Data.Clone()
                        End If

                        'Get only the rows that have error.
                        .Grid.ErrorData.ImportRow(changedRow)

                        .Grid.ErrorCount += 1
                    Else

                        .Grid.SuccessCount += 1

                    End If


                Next
            End If

            'Return that the save was successful
            Return .Grid.IsSuccess()
        End With
    End Function

#End Region

#Region "Validation"

    ''' <summary>
    ''' A blank vintage passes. A vintage outside the text box's MinValue..MaxValue, or no filter
    ''' selected, fails.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            If Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
                Return False
            ElseIf Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
                Return False
            ElseIf Not Filters_IsSelected() Then
                Return False
            Else
                Return True
            End If

        End With
    End Function

#End Region

    Public Sub SupplierIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            ' The lookup is made only for a set SupplierID. A lookup with no rows clears the shown
            ' name.
            If .SupplierID.HasValue Then
                Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
                If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data

                If IsNotEmpty(dt) Then
                    .SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
                Else
                    .SupplierIDFilterSelector.Value = Nothing
                End If
            Else
                .SupplierIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub


End Class

End Namespace
