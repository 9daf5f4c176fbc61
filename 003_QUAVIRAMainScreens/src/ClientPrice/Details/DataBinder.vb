' Loads, redisplays and saves client price rows for a details screen built from a shared
' Configuration, whose Fields hold the filter controls and two grids. RefreshMainFilters resets
' the filters on first open, fills the lookup combo boxes, cascades product type to category to
' subcategory, and then uses Filters_IsValid to decide whether the filter button shows. The two
' Refresh methods run the same filtered list query, add bookkeeping columns and merge back rows
' that failed the last save. ClientPriceGrid_Save deletes and saves marked rows and collects each
' failure in the grid's ErrorData. The next Refresh_ClientPriceGrid call places those rows back on
' the grid and then clears ErrorData, so the save must come before that refresh for errors to
' appear.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common

Namespace ClientPrice.Details
    Partial Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration. Each public method reads the current controls through its
        ''' Fields, so filter values are taken live at call time rather than cached here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only keeps the configuration. Nothing is loaded here; the grids and filters get data
        ''' only when a refresh method runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Reloads the main grid from the data layer using every filter control's current value. It
        ''' then merges in rows left over from the last failed save so the user can see and correct
        ''' them.
        ''' </summary>
        Public Sub Refresh_ClientPriceGrid()
            Dim f As Fields = _cfg.Fields

            ' The positional arguments follow the order the list query expects.
            ' Refresh_ClientPrice_InternalGrid passes the identical list, so both grids are built
            ' from the same filtered query.
            ClientPriceGrid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(
                f.DBSearchTextFilterTextBox.Value _
                , f.AccountManagerUIDFilterComboBox.SelectedValue _
                , f.ClientID _
                , f.IsBiodynamicFilterCheckBox.IsChecked _
                , f.IsFineWineFilterCheckBox.IsChecked _
                , f.IsOrganicFilterCheckBox.IsChecked _
                , f.IsSparklingFilterCheckBox.IsChecked _
                , f.ProducerIDFilterComboBox.SelectedValue _
                , f.ProductCategoryIDFilterComboBox.SelectedValue _
                , f.ProductID _
                , f.ProductSubCategoryIDFilterComboBox.SelectedValue _
                , f.ProductTypeIDFilterComboBox.SelectedValue _
                , f.SupplierID _
                , f.IsAgencyFilterCheckBox.IsChecked _
                , f.IsVeganFilterCheckBox.IsChecked _
                , f.IsVegetarianFilterCheckBox.IsChecked _
                , f.IsVindiesFilterCheckBox.IsChecked _
                , f.IsAgencyOrVindiesFilterCheckBox.IsChecked _
                , f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked _
                , f.ClientPriceGroupIDFilterComboBox.SelectedValue _
                , f.MaxProductStrengthFilterTextBox.Value _
                , f.MinProductStrengthFilterTextBox.Value _
                )

            ' A failed query raises ScreenDataException carrying the whole result, so RefreshGrid
            ' is not reached and the grid is not redrawn.
            If Not ClientPriceGrid_DATA.CacheItem.Success Then
                Throw New Structures.ScreenDataException(ClientPriceGrid_DATA.CacheItem)
            End If

            ' This runtime permission is applied together with the error-button permission by
            ' ApplyPermissionType at the end of the method.
            f.ClientPriceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim dat As DataTable = ClientPriceGrid_DATA.CacheItem.Data

            ' Five client-side columns are appended after the query columns. Validity defaults to
            ' True, the deleted, changed and error flags default to False, and the error text
            ' defaults to empty, so freshly loaded rows start valid and unchanged. Their order
            ' matters because error rows are copied back by ItemArray position, and ErrorData is a
            ' clone of this same grid schema.
            dat.Columns.Add(New DataColumn(Fields.ClientPriceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dat.Columns.Add(New DataColumn(Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPriceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPriceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ClientPriceGrid_Save fills ErrorData when rows fail, so a non-empty value means the
            ' last save left rows to show again.
            If f.ClientPriceGrid.ErrorData IsNot Nothing Then
                Dim errorList As New List(Of String)
                For Each errorDataRow_0 As DataRow In f.ClientPriceGrid.ErrorData.Rows '==== Because of error on row insert, only successful rows are posted
                    ' A missing ClientPriceID marks a row that was never inserted, so there is no
                    ' fetched row to match it against.
                    Dim errorDataRow_ClientPriceID As Integer? = errorDataRow_0.Field(Of Integer?)(Fields.ClientPriceGrid_Columns.ClientPriceID.ColumnName)

                    If errorDataRow_ClientPriceID Is Nothing Then
                        '==== On ClientPrice row insert, post back row to the 0 index position so it is always visible
                        Dim dataTableRowNewRow As DataRow = dat.NewRow
                        ' Copying ItemArray transfers every value, including the error flag, error
                        ' text and change flags, into the new row.
                        dataTableRowNewRow.ItemArray = errorDataRow_0.ItemArray
                        ' Each insert goes to position 0, so with two failed inserts A then B, B
                        ' ends up above A.
                        dat.Rows.InsertAt(dataTableRowNewRow, 0)
                    Else
                        '=== If Error Row is valid then post back to current grid row
                        Dim correspondingDatatableRow As IEnumerable(Of DataRow) = _
                            From row As DataRow In dat.Rows.Cast(Of Object)() _
                            Where row.Field(Of Integer?)(Fields.ClientPriceGrid_Columns.ClientPriceID.ColumnName) = errorDataRow_ClientPriceID _
                            Select row
                        ' No fetched row has this ID, for example when another user deleted the
                        ' row or it no longer falls within the filters. The error cannot be placed
                        ' on the grid and is listed for the message instead.
                        If Not correspondingDatatableRow.Any Then
                            Dim errorText As String = errorDataRow_0.Field(Of String)(Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Each entry shows the ID column name and value on one line, then the
                            ' error text from its first asterisk onward on the next line.
                            errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.ClientPriceGrid_Columns.ClientPriceID.ColumnName, errorDataRow_ClientPriceID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
                        Else
                            ' The first matching row is overwritten in place with the failed row's
                            ' values. The user's unsaved edits and the error message then replace
                            ' the freshly loaded data for that price.
                            dat.Rows(dat.Rows.IndexOf(correspondingDatatableRow(0))).ItemArray = errorDataRow_0.ItemArray
                        End If
                    End If
                Next

                ' One message box lists all unplaceable errors together rather than showing one
                ' box per row.
                If errorList.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}")
                End If

                ' The error button is shown read-only only if at least one error row landed on the
                ' grid. With 3 error rows of which 1 was unplaceable, 3 > 1 shows it; with all 3
                ' unplaceable, 3 > 3 is false and the button is hidden.
                If f.ClientPriceGrid.ErrorData.Rows.Count > errorList.Count Then
                    Fields.ClientPriceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read_Only
                Else
                    Fields.ClientPriceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                End If
                ' The grid stays dirty so the reposted rows, whose change and deleted flags came
                ' across with their values, are sent again on the next ClientPriceGrid_Save.
                f.ClientPriceGrid.IsDirty = True
            Else
                ' Without pending errors the grid starts clean and the error button is hidden.
                Fields.ClientPriceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                f.ClientPriceGrid.IsDirty = False
            End If

            ' ErrorData is cleared before redrawing so the same errors are not merged again on a
            ' later refresh. ClientPriceGrid_Save recreates it only when a row fails.
            f.ClientPriceGrid.ErrorData = Nothing
            f.ClientPriceGrid.RefreshGrid(dat)
            f.ClientPriceGrid.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Reloads the internal grid with the same query and filters as Refresh_ClientPriceGrid. It
        ''' follows the same error merge steps, using the internal grid's own columns, ErrorData,
        ''' dirty flag and error button.
        ''' </summary>
        Public Sub Refresh_ClientPrice_InternalGrid()
            Dim f As Fields = _cfg.Fields

            ClientPrice_InternalGrid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(
                f.DBSearchTextFilterTextBox.Value _
                , f.AccountManagerUIDFilterComboBox.SelectedValue _
                , f.ClientID _
                , f.IsBiodynamicFilterCheckBox.IsChecked _
                , f.IsFineWineFilterCheckBox.IsChecked _
                , f.IsOrganicFilterCheckBox.IsChecked _
                , f.IsSparklingFilterCheckBox.IsChecked _
                , f.ProducerIDFilterComboBox.SelectedValue _
                , f.ProductCategoryIDFilterComboBox.SelectedValue _
                , f.ProductID _
                , f.ProductSubCategoryIDFilterComboBox.SelectedValue _
                , f.ProductTypeIDFilterComboBox.SelectedValue _
                , f.SupplierID _
                , f.IsAgencyFilterCheckBox.IsChecked _
                , f.IsVeganFilterCheckBox.IsChecked _
                , f.IsVegetarianFilterCheckBox.IsChecked _
                , f.IsVindiesFilterCheckBox.IsChecked _
                , f.IsAgencyOrVindiesFilterCheckBox.IsChecked _
                , f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked _
                , f.ClientPriceGroupIDFilterComboBox.SelectedValue _
                , f.MaxProductStrengthFilterTextBox.Value _
                , f.MinProductStrengthFilterTextBox.Value _
            )

            If Not ClientPrice_InternalGrid_DATA.CacheItem.Success Then
                Throw New Structures.ScreenDataException(ClientPrice_InternalGrid_DATA.CacheItem)
            End If

            f.ClientPrice_InternalGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim dat As DataTable = ClientPrice_InternalGrid_DATA.CacheItem.Data

            ' Same five bookkeeping columns and defaults as the main grid, taken from the internal
            ' grid's column definitions so ItemArray copies line up.
            dat.Columns.Add(New DataColumn(Fields.ClientPrice_InternalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dat.Columns.Add(New DataColumn(Fields.ClientPrice_InternalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPrice_InternalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dat.Columns.Add(New DataColumn(Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If f.ClientPrice_InternalGrid.ErrorData IsNot Nothing Then
                Dim errorList As New List(Of String)
                For Each errorDataRow_0 As DataRow In f.ClientPrice_InternalGrid.ErrorData.Rows '==== Because of error on row insert, only successful rows are posted
                    Dim errorDataRow_ClientPriceID As Integer? = errorDataRow_0.Field(Of Integer?)(Fields.ClientPrice_InternalGrid_Columns.ClientPriceID.ColumnName)

                    If errorDataRow_ClientPriceID Is Nothing Then
                        '==== On ClientPrice row insert, post back row to the 0 index position so it is always visible
                        Dim dataTableRowNewRow As DataRow = dat.NewRow
                        dataTableRowNewRow.ItemArray = errorDataRow_0.ItemArray
                        dat.Rows.InsertAt(dataTableRowNewRow, 0)
                    Else
                        '=== If Error Row is valid then post back to current grid row
                        Dim correspondingDatatableRow As IEnumerable(Of DataRow) = _
                            From row As DataRow In dat.Rows.Cast(Of Object)() _
                            Where row.Field(Of Integer?)(Fields.ClientPrice_InternalGrid_Columns.ClientPriceID.ColumnName) = errorDataRow_ClientPriceID _
                            Select row
                        ' An error row whose ID is no longer returned by the query is collected
                        ' for the message instead of being placed on the grid.
                        If Not correspondingDatatableRow.Any Then
                            Dim errorText As String = errorDataRow_0.Field(Of String)(Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.ClientPrice_InternalGrid_Columns.ClientPriceID.ColumnName, errorDataRow_ClientPriceID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
                        Else
                            dat.Rows(dat.Rows.IndexOf(correspondingDatatableRow(0))).ItemArray = errorDataRow_0.ItemArray
                        End If
                    End If
                Next

                If errorList.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}")
                End If

                ' Same rule as the main grid: the button is read-only when at least one error row
                ' was placed, and invisible when every error row was unplaceable.
                If f.ClientPrice_InternalGrid.ErrorData.Rows.Count > errorList.Count Then
                    Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read_Only
                Else
                    Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                End If
                f.ClientPrice_InternalGrid.IsDirty = True
            Else
                Fields.ClientPrice_InternalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                f.ClientPrice_InternalGrid.IsDirty = False
            End If

            f.ClientPrice_InternalGrid.ErrorData = Nothing
            f.ClientPrice_InternalGrid.RefreshGrid(dat)
            f.ClientPrice_InternalGrid.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Prepares the filter panel. It clears the filters on first open, reloads the lookups,
        ''' cascades the product hierarchy and sets the selector texts. Finally it shows or hides
        ''' the filter button depending on Filters_IsValid.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim f As Fields = _cfg.Fields

            ' IsSuppressEvents is turned back off in the Finally block, so a lookup that throws
            ' ScreenDataException cannot leave events switched off.
            WFSV.IsSuppressEvents = True
            Try

            ' Before the screen is initialised, every filter is reset to empty or unchecked. After
            ' initialisation the user's current filters survive a call to this method.
            If Not _cfg.IsInitialised Then
                f.DBSearchTextFilterTextBox.Value = Nothing
                f.ClientID = Nothing
                f.ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
                f.SupplierID = Nothing
                f.IsAgencyFilterCheckBox.IsChecked = False
                f.IsVindiesFilterCheckBox.IsChecked = False
                f.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
                f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
                f.ProductTypeIDFilterComboBox.SelectedValue = Nothing
                f.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                f.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                f.IsOrganicFilterCheckBox.IsChecked = False
                f.IsBiodynamicFilterCheckBox.IsChecked = False
                f.IsFineWineFilterCheckBox.IsChecked = False
                f.IsSparklingFilterCheckBox.IsChecked = False
                f.IsVegetarianFilterCheckBox.IsChecked = False
                f.IsVeganFilterCheckBox.IsChecked = False
                f.ProducerIDFilterComboBox.SelectedValue = Nothing
                f.ProductID = Nothing
                f.MinProductStrengthFilterTextBox.Value = Nothing
                f.MaxProductStrengthFilterTextBox.Value = Nothing
                f.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Each lookup follows the same steps: fetch the list, throw ScreenDataException on
            ' failure, then bind the combo box to its ID and display-name columns.
            FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.Get()
            If Not FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM)
            End If
            f.ClientPriceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Data, Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsAgencyFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsVindiesFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False

            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get()
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
            End If
            f.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsOrganicFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsBiodynamicFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsFineWineFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsSparklingFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsVegetarianFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsVeganFilterCheckBox.IsChecked = False

            FILTER_PANEL_DATA.ProducerID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Producer_List.Get()
            If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
            End If
            f.ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM)
            End If
            f.AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            ' Category depends on product type. With a type chosen, that type's categories are
            ' loaded and the combo box is enabled; without one, the category is cleared and made
            ' read-only.
            If f.ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, f.ProductTypeIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                End If
                f.ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                f.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Else
                f.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                f.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read_Only
            End If

            ' This runs after the category step, so clearing the product type also clears the
            ' subcategory. Type Nothing sets category to Nothing, this test then fails, and the
            ' subcategory is cleared and made read-only too.
            If f.ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(f.ProductCategoryIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                End If
                f.ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                f.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Else
                f.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                f.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read_Only
            End If

            ' When the screen is opened with spawn parameters, the product filter starts at the
            ' spawned ProductID. This runs after the first-open reset, so the reset cannot wipe
            ' it.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                f.ProductID = _cfg.SpawnParameters.ProductID
            End If

            ' The selectors show names rather than IDs, so each name is looked up from the ID now
            ' stored. They run last so a spawned ProductID is already in place.
            ClientIDFilterSelector_SetDisplayValue()
            SupplierIDFilterSelector_SetDisplayValue()
            ProductIDFilterSelector_SetDisplayValue()

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Checked after events are back on. An out-of-range strength or an empty filter set
            ' hides the filter button, and Filters_IsSelected may update the validation label
            ' along the way.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If
        End Sub

        ''' <summary>
        ''' Valid means each strength bound lies within its own text box's MinValue and MaxValue and
        ''' at least one filter is set. An empty strength box passes the range checks.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            ' The range checks run first. When one fails, Filters_IsSelected is not called and the
            ' validation label keeps whatever caption it had before.
            If f.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso f.MinProductStrengthFilterTextBox.Value < f.MinProductStrengthFilterTextBox.MinValue Then Return False
            If f.MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso f.MinProductStrengthFilterTextBox.Value > f.MinProductStrengthFilterTextBox.MaxValue Then Return False
            If f.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso f.MaxProductStrengthFilterTextBox.Value < f.MaxProductStrengthFilterTextBox.MinValue Then Return False
            If f.MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso f.MaxProductStrengthFilterTextBox.Value > f.MaxProductStrengthFilterTextBox.MaxValue Then Return False

            If Not Filters_IsSelected() Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Shows the client's name in the selector for the current ClientID. An unset ID, or a
        ''' search that returns no rows, leaves the selector empty.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            Dim f As Fields = _cfg.Fields

            If f.ClientID IsNot Nothing Then
                ' Searches by the stored ID. A failed call throws, and when several rows return
                ' only the first row's name is shown.
                Dim searchResult = Common.Helpers.RENNONOR.DataLayer.Client_Search.Get(, f.ClientID)
                If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data

                If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    f.ClientIDFilterSelector.Value = (dt.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString)
                Else
                    f.ClientIDFilterSelector.Value = Nothing
                End If
            Else
                f.ClientIDFilterSelector.Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as the client selector, using the supplier search and showing SUPPLIERNAME.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_SetDisplayValue()
            Dim f As Fields = _cfg.Fields

            If f.SupplierID IsNot Nothing Then
                Dim searchResult = Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(, False, f.SupplierID)
                If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data

                If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    f.SupplierIDFilterSelector.Value = (dt.Rows(0).Field(Of String)(DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString)
                Else
                    f.SupplierIDFilterSelector.Value = Nothing
                End If
            Else
                f.SupplierIDFilterSelector.Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Same pattern for products, showing the full product name. The search takes many
        ''' positional arguments, and ProductID is passed in the third position.
        ''' </summary>
        Public Sub ProductIDFilterSelector_SetDisplayValue()
            Dim f As Fields = _cfg.Fields

            If f.ProductID IsNot Nothing Then
                Dim searchResult = Common.Helpers.RENNONOR.DataLayer.Product_Search.Get(,, f.ProductID,,,,,,,,,,,,,, False, False, False, False)
                If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data

                If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    f.ProductIDFilterSelector.Value = (dt.Rows(0).Field(Of String)(DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString)
                Else
                    f.ProductIDFilterSelector.Value = Nothing
                End If
            Else
                f.ProductIDFilterSelector.Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Sends the main grid's pending deletes and edits one row at a time, then returns the
        ''' grid's IsSuccess. Failed rows are flagged and copied into ErrorData, where
        ''' Refresh_ClientPriceGrid places them back on the grid.
        ''' </summary>
        Public Function ClientPriceGrid_Save() As Boolean
            Try
                Dim f As Screens.ClientPrice.Details.Fields = _cfg.Fields

                ' A clean grid sends nothing and returns IsSuccess without resetting the counts.
                If f.ClientPriceGrid.IsDirty Then
                    ' Counts are reset here because each processed row adds to SuccessCount or
                    ' ErrorCount below.
                    f.ClientPriceGrid.ResetCounts()

                    ' Deletes run before saves. A row marked deleted is never saved even if it
                    ' also has changes, because the save query below excludes deleted rows.
                    For Each deletedRow As DataRow In (
                        From row As DataRow In f.ClientPriceGrid.Data _
                        Where row.Field(Of Boolean?)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault _
                        Select row
                        )

                        ' The delete is driven only by the row's CLIENTPRICEID.
                        Dim result As ProcResult = Common.Helpers.RENNONOR.DataLayer.ClientPrice.Delete(
                            deletedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEID))
                        ' Only non-validation failures are logged. Every failure marks the row
                        ' with the user error message and the error flag before the row is copied.
                        If Not result.Success Then
                            If result.IsNotValidation Then
                                MainForm.LogScreenProcResultError(result)
                            End If
                            deletedRow.SetField(Of String)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created lazily as an empty copy of the grid's schema. A
                            ' save with no failures leaves it Nothing, so the next refresh treats
                            ' the grid as clean.
                            If f.ClientPriceGrid.ErrorData Is Nothing Then
                                f.ClientPriceGrid.ErrorData = f.ClientPriceGrid.Data.Clone
                            End If
                            ' ImportRow copies the row with its new error fields, so the copy
                            ' still carries its deleted flag when it is reposted.
                            f.ClientPriceGrid.ErrorData.ImportRow(deletedRow)
                            f.ClientPriceGrid.ErrorCount += 1
                        Else
                            f.ClientPriceGrid.SuccessCount += 1
                        End If
                    Next

                    ' Changed rows that are not marked deleted are saved. Rows that were never
                    ' inserted carry no CLIENTPRICEID and pass Nothing for it.
                    For Each changedRow As DataRow In (
                        From row As DataRow In f.ClientPriceGrid.Data _
                        Where row.Field(Of Boolean?)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault = True _
                            And row.Field(Of Boolean?)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED.ColumnName) = False _
                        )

                        ' Client, price ID, resale price, item price, product and reference number
                        ' are read from the list query's columns in the order the save expects.
                        Dim result As ProcResult = Common.Helpers.RENNONOR.DataLayer.ClientPrice.Save(
                            changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTID),
                            changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEID),
                            changedRow.Field(Of Decimal?)(DAL.Silos.ClientPrice_List.Fields.CLIENTRESALEPRICE),
                            changedRow.Field(Of Decimal?)(DAL.Silos.ClientPrice_List.Fields.ITEMPRICE),
                            changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.PRODUCTID),
                            changedRow.Field(Of String)(DAL.Silos.ClientPrice_List.Fields.REFNO)
                            )
                        ' Failure handling matches the delete pass, so ErrorData can hold failed
                        ' deletes and failed saves together in one table.
                        If Not result.Success Then
                            If result.IsNotValidation Then
                                MainForm.LogScreenProcResultError(result)
                            End If
                            changedRow.SetField(Of String)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Screens.ClientPrice.Details.Fields.ClientPriceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If f.ClientPriceGrid.ErrorData Is Nothing Then
                                f.ClientPriceGrid.ErrorData = f.ClientPriceGrid.Data.Clone
                            End If
                            f.ClientPriceGrid.ErrorData.ImportRow(changedRow)
                            f.ClientPriceGrid.ErrorCount += 1
                        Else
                            f.ClientPriceGrid.SuccessCount += 1
                        End If
                    Next
                End If

                ' IsSuccess is read from the grid after both passes have updated its counts.
                Return f.ClientPriceGrid.IsSuccess
            Finally
            End Try
        End Function

      ''' <summary>
      ''' True when at least one filter is set.
      ''' </summary>
      Public Function Filters_IsSelected() As Boolean
        Dim f As Fields = _cfg.Fields
        ' The caption is cleared first, so a previous warning disappears as soon as any filter is
        ' found.
        f.Filter_ValidationLabel.Caption = ""
        ' Checks return at the first filter that is set, so their order does not change the
        ' result. An unchecked flag counts as not set.
        If f.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
        If f.ClientID IsNot Nothing Then Return True
        If f.ClientPriceGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.SupplierID IsNot Nothing Then Return True
        If f.IsAgencyFilterCheckBox.IsChecked = True Then Return True
        If f.IsVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.IsAgencyOrVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = True Then Return True
        If f.ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.IsOrganicFilterCheckBox.IsChecked = True Then Return True
        If f.IsBiodynamicFilterCheckBox.IsChecked = True Then Return True
        If f.IsFineWineFilterCheckBox.IsChecked = True Then Return True
        If f.IsSparklingFilterCheckBox.IsChecked = True Then Return True
        If f.IsVegetarianFilterCheckBox.IsChecked = True Then Return True
        If f.IsVeganFilterCheckBox.IsChecked = True Then Return True
        If f.ProducerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductID IsNot Nothing Then Return True
        If f.MinProductStrengthFilterTextBox.Value IsNot Nothing Then Return True
        If f.MaxProductStrengthFilterTextBox.Value IsNot Nothing Then Return True
        If f.AccountManagerUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        ' Reached only when every filter is empty or unchecked, which also hides the filter button
        ' in RefreshMainFilters.
        f.Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End Function

    End Class
End Namespace
