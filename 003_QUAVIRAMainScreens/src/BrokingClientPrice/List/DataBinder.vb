' Backs a list screen of client prices per product: it loads the filter panel, fetches grid rows
' for the chosen filters, and writes deleted and edited grid rows back through the data layer.
' RefreshMainFilters fills the filter combos and, on first load only, resets filter values or
' takes them from spawn parameters. Refresh_Grid then fetches rows for those filter values, adds
' shaping columns and merges in any rows that failed to save. Grid_Save copies each failed row
' into Grid.ErrorData, and the next Refresh_Grid consumes and clears that table, so a save is
' expected to be followed by a refresh. The shared state is _cfg.Fields, the Grid_DATA and
' FILTER_PANEL_DATA cache items, and Grid.ErrorData.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports System.Linq
Imports Fields = QUAVIRA.Main.Screens.BrokingClientPrice.List.Fields
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings


Namespace BrokingClientPrice.List

  ''' <summary>
  ''' Works on the controls held by the configuration's Fields, reading them afresh in each method
  ''' rather than keeping its own copy.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' Supplies Fields, IsInitialised, SpawnParameters and DataBinder, which decide what each
    ''' method loads and whether first-load defaults apply.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#Region " Lifetime Events "
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region 'Lifetime Events


#Region " Data-Retrieval "

    ''' <summary>
    ''' Rebuilds the grid from the database for the current filter values, then lays over it any
    ''' rows that failed at the last save, so that the user's unsaved edits and their error messages
    ''' survive the refresh.
    ''' </summary>
    Public Sub Refresh_Grid()

      Dim screenFields As Fields = _cfg.Fields

      RefreshGridCombos_Grid()

      RefreshGridCombos_Grid()
      ' Every filter value is read from the panel at call time, so the filters must already hold
      ' their values, as RefreshMainFilters leaves them. The checkbox states go through CBool and
      ' the combo selections are passed as they stand.
      Grid_DATA.CacheItem = RENNONOR.DataLayer.BrokingClientPrice.Get(CStr(screenFields.DBSearchTextFilterTextBox.Value), CBool(screenFields.IsBiodynamicFilterCheckBox.IsChecked), CBool(screenFields.IsFineWineFilterCheckBox.IsChecked), CBool(screenFields.IsOrganicFilterCheckBox.IsChecked), CBool(screenFields.IsSparklingFilterCheckBox.IsChecked), screenFields.ProducerIDFilterComboBox.SelectedValue, screenFields.ProductCategoryIDFilterComboBox.SelectedValue, screenFields.ProductID, screenFields.ProductSubCategoryIDFilterComboBox.SelectedValue, screenFields.ProductTypeIDFilterComboBox.SelectedValue, screenFields.SellingClientID, CBool(screenFields.IsVeganFilterCheckBox.IsChecked), CBool(screenFields.IsVegetarianFilterCheckBox.IsChecked))
      ' A failed fetch stops the refresh before any grid state changes, so the grid keeps its
      ' previous rows and ErrorData.
      If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
      'Only Read Permission will be applied going forwards. Ensure Design Permission and RunTime are valid
      screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Read

      ' The shaping columns below are added to this table, which is the one later handed to
      ' RefreshGrid.
      Dim gridData As DataTable = Grid_DATA.CacheItem.Data

      'Add the shaping columns to the results
      gridData.Columns.Add(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)).DefaultValue = True
      ' Rows created after these columns exist, such as those made by NewRow below, take these
      ' defaults. Grid_Save reads the flags as nullable and treats a null as False.
      gridData.Columns.Add(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)).DefaultValue = False
      gridData.Columns.Add(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)).DefaultValue = False
      gridData.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)).DefaultValue = False
      gridData.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)).DefaultValue = ""


      'Merge previous out-of-sync rows into grid data, or add messages to list
      If Not screenFields.Grid.ErrorData Is Nothing Then
        ' Holds one display line for each error row whose database row can no longer be found,
        ' shown together in a single message after the loop.
        Dim errorsNotFound As New List(Of String)
        For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
          ' Error rows are matched to fetched rows by ProductID and SellingClientID. A row with no
          ' ProductID never reached the database, so it is re-added below instead of matched.
          Dim key As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
          ' The selling client is part of the match because the same product can appear once per
          ' client.
          Dim clientKey As Integer? = errorRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTID)
          If key.HasValue Then
            Dim gridRows As IEnumerable(Of DataRow) = gridData.Rows.Cast(Of DataRow).Where(
                Function(row As DataRow)
                  ' Comparing nullable integers with = gives Nothing when either side is null, and
                  ' GetValueOrDefault turns that into no match. Nullable.Equals treats two nulls
                  ' as equal, so key 5 with a null client matches a row with ProductID 5 and a
                  ' null SellingClientID.
                  Return (row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = key).GetValueOrDefault() AndAlso
                         Nullable.Equals(row.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTID), clientKey)
                End Function
              ).Select(
                Function(row As DataRow)
                  Return row
                End Function
              )

            ' No fetched row has this product and client pair, so the error cannot be shown on the
            ' grid and is reported in the message instead.
            If Not gridRows.Any() Then
              'Error
              Dim msg As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Each entry is the ProductID column name and key, a line break, then the stored
              ' error text from its first asterisk onward.
              errorsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductID.ColumnName, key, vbCrLf, msg.Substring(msg.IndexOf("*")) & vbCrLf & ""))
            Else
              'Update
              Dim index As Integer = gridData.Rows.IndexOf(gridRows(0))
              ' ItemArray is copied by position, so ErrorData must keep the same column order as
              ' gridData, shaping columns included. Only the first grid row with that ProductID and
              ' SellingClientID is overwritten, restoring the user's edits with their error flag and text.
              gridData.Rows(index).ItemArray = errorRow.ItemArray

            End If
          Else
            'Add
            Dim newRow As DataRow = gridData.NewRow()
            ' ItemArray assignment is positional, so this relies on ErrorData having gridData's
            ' column order, as with the update above.
            newRow.ItemArray = errorRow.ItemArray
            ' Inserting at position 0 puts the unsaved new rows at the top of the grid, above the
            ' fetched rows.
            gridData.Rows.InsertAt(newRow, 0)
          End If
        Next

        ' All unmatched errors are shown in one message box rather than one per row.
        If errorsNotFound.Count > 0 Then
          Dim message As String = String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorsNotFound.ToArray()))
          MessageBoxHelper.ShowOK(message, False)
        End If

        ' The count comparison means at least one error row was merged or re-added. For example, 3
        ' error rows with 1 unmatched gives 3 > 1, so the error button is shown; 2 rows with 2
        ' unmatched hides it.
        If screenFields.Grid.ErrorData.Rows.Count > errorsNotFound.Count Then
          'Grid has unhandled Errors
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
        Else
          'Grid has no unhandled Errors
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        End If
        ' While restored error rows are on the grid, adding rows is blocked, and the grid is
        ' marked dirty so the next Grid_Save retries the restored rows.
        screenFields.Grid.IsInsertable = False

        screenFields.Grid.IsDirty = True
      Else
        ' With no failed rows from a previous save, the error button is hidden and the grid starts
        ' clean and insertable.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        screenFields.Grid.IsInsertable = True
        screenFields.Grid.IsDirty = False

      End If

      ' ErrorData is cleared so the same failures are not merged again on a later refresh.
      ' Grid_Save rebuilds it if rows fail again.
      screenFields.Grid.ErrorData = Nothing
      ' The grid is bound only after the error merge, so the user sees fetched rows and restored
      ' rows together.
      screenFields.Grid.RefreshGrid(gridData, Nothing)

      ' Applies the Read runtime permission set earlier together with the error button's design
      ' permission chosen above.
      screenFields.Grid.ControlPermissions.ApplyPermissionType()

    End Sub


    ''' <summary>
    ''' Loads the client and product lists that the grid's SellingClientID and ProductID columns use
    ''' as combo sources. A failed fetch throws before the matching column is updated.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()
      Dim screenFields As Fields = _cfg.Fields

      ' Client list fetched with no name filter; the same call pattern is used for the product
      ' list below.
      Grid_DATA.SellingClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Nothing, False)
      If Not Grid_DATA.SellingClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.SellingClientID_CACHEITEM)
      screenFields.Grid.SetComboData(Fields.Grid_Columns.SellingClientID, Grid_DATA.SellingClientID_CACHEITEM?.Data)
      Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, False, Nothing, Nothing)
      If Not Grid_DATA.ProductID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ProductID_CACHEITEM)
      screenFields.Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)
      screenFields = Nothing

    End Sub

    ''' <summary>
    ''' Fills the filter panel's combos and sets filter values. Defaults and spawn values apply only
    ''' while _cfg.IsInitialised is False, so later calls reload the combo lists but keep the user's
    ''' current choices.
    ''' </summary>
    Public Sub RefreshMainFilters()
      Dim screenFields As Fields = _cfg.Fields

      ' Control value changes made here would otherwise raise the screens' change events. The
      ' Finally block turns suppression off again even when a data call throws.
      WFSV.IsSuppressEvents = True
      Try

      'Reset the main screen filter values
      'To defaults on first control load only
      If Not _cfg.IsInitialised Then
        ' Every filter starts empty or unchecked on first load. The spawn values below are applied
        ' after this reset so that they win.
        screenFields.DBSearchTextFilterTextBox.Value = Nothing
        screenFields.SellingClientID = Nothing
        screenFields.ProductTypeIDFilterComboBox.SelectedValue = Nothing
        screenFields.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        screenFields.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        screenFields.IsOrganicFilterCheckBox.IsChecked = False
        screenFields.IsBiodynamicFilterCheckBox.IsChecked = False
        screenFields.IsFineWineFilterCheckBox.IsChecked = False
        screenFields.IsSparklingFilterCheckBox.IsChecked = False
        screenFields.IsVegetarianFilterCheckBox.IsChecked = False
        screenFields.IsVeganFilterCheckBox.IsChecked = False
        screenFields.ProducerIDFilterComboBox.SelectedValue = Nothing
        screenFields.ProductID = Nothing
      End If

      'filters that activate on first control load only 
      'in addition to the standard reset to defaults rules
      If Not _cfg.IsInitialised Then

        ' When the screen was opened with spawn values, the selling client filter starts from that
        ' client instead of being empty.
        If _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.SellingClientID = _cfg.SpawnParameters.SellingClientID
      End If

      'LOAD COMBOS FOR MAIN FILTERS
      'Comboboxes will load all datarows with IsActive=1 ->no parameters requiredThey should
      'contain ALL options regardless of the current dropdowns selection
    
      FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
      ' A failed fetch throws out of the Try, and the Finally still restores event handling.
      If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
      ' The combo is bound to the fetched rows with the type ID and type name fields. The same
      ' pattern follows for categories, subcategories and producers.
      screenFields.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
    
      ' Categories and subcategories are fetched with no parent filter, so each combo lists every
      ' option whatever the other combos hold.
      FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
      screenFields.ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
    
      FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
      screenFields.ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)

      'LOAD CHECKBOXES FOR MAIN FILTERS
      If Not _cfg.IsInitialised Then
        ' These run only on first load without spawn values. Together with the reset above, every
        ' flag checkbox starts unchecked on first load, spawned or not.
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsOrganicFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsBiodynamicFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsFineWineFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsSparklingFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsVegetarianFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsVeganFilterCheckBox.IsChecked = False
      End If

      'LOAD COMBOS FOR ADVANCED FILTERS
      'which remain bound to standard filter values
     
      FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
      ' Same failure handling as the main filter combos: the exception leaves the filter panel
      ' partly loaded.
      If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
      ' The producer combo is bound with the producer ID and producer name fields, following the
      ' main filter pattern.
      screenFields.ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Common.DAL.Silos.Producer_List.Fields.PRODUCERID, Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)
     

      'LOAD ADVANCED FILTERS WITH DEFAULTS
      'When launched from spawn call
      If Not _cfg.IsInitialised Then
        ' The spawn ProductID is applied after the reset above, so a spawned screen opens filtered
        ' to that product.
        If _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.ProductID = _cfg.SpawnParameters.ProductID
      End If


      'load multisearch combos for main filter
      SellingClientIDFilterSelector_SetDisplayValue()
      ' The two selectors show text, while the filter values are IDs, so their display text is
      ' looked up from the IDs set above.
      ProductIDFilterSelector_SetDisplayValue()


      Finally
        ' Event handling is restored before permissions are set.
        WFSV.IsSuppressEvents = False
      End Try

      'override default permission type access
      If _cfg.DataBinder.Filters_IsValid Then
        ' With Filters_IsValid as shown returning True, the filter button always ends up with
        ' Write as its modal permission.
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
      Else
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.None
      End If
      screenFields = Nothing


    End Sub

#End Region 'Data-Retrieval


#Region " Filters "

    ''' <summary>
    ''' Returns True for every filter state, so the filter button is never disabled by validation.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      Dim screenFields As Fields = _cfg.Fields

      Return True
    End Function

    ''' <summary>
    ''' Shows the name of the client whose ID is in SellingClientID. A null ID, or a search that
    ''' returns no rows, leaves the selector blank.
    ''' </summary>
    Public Sub SellingClientIDFilterSelector_SetDisplayValue()
      Dim screenFields As Fields = _cfg.Fields

      If screenFields.SellingClientID IsNot Nothing Then
        ' The client ID goes in the second argument and every other search criterion is Nothing.
        ' Only the first returned row is used.
        Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, screenFields.SellingClientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          screenFields.SellingClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
        Else
          screenFields.SellingClientIDFilterSelector.Value = Nothing
        End If
      Else
        screenFields.SellingClientIDFilterSelector.Value = Nothing
      End If
      screenFields = Nothing

    End Sub

    ''' <summary>
    ''' Shows the full product name for ProductID, following the same rules as the client selector:
    ''' a null ID or no result clears it.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()
      Dim screenFields As Fields = _cfg.Fields

      If screenFields.ProductID IsNot Nothing Then
        ' The product ID goes in the third argument and every other search criterion is Nothing.
        ' Only the first returned row is used.
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, Nothing, screenFields.ProductID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          screenFields.ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString()
        Else
          screenFields.ProductIDFilterSelector.Value = Nothing
        End If
      Else
        screenFields.ProductIDFilterSelector.Value = Nothing
      End If
      screenFields = Nothing

    End Sub

#End Region 'Filters


#Region " Grid Data "

    ''' <summary>
    ''' Writes the grid's pending changes, deletions first and then edits, and records each row's
    ''' outcome in the grid's success and error counts. A clean grid skips every database call, and
    ''' the result comes from the grid's own success check.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      Dim screenFields As Fields = _cfg.Fields

      If screenFields.Grid.IsDirty Then

        ' Counts start from zero on every save, so the result reflects only this attempt.
        screenFields.Grid.ResetCounts()

        'DELETED rows
        For Each deletedRow As DataRow In screenFields.Grid.Data.AsEnumerable().Where(
                     Function(row As DataRow)
                       ' A null IsDeleted counts as not deleted.
                       Return row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()
                     End Function
                 ).Select(
                     Function(row As DataRow) row
                 )

          ' A deletion is keyed on product, selling client and stock type, all read as nullable
          ' values from the row.
          Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.BrokingClientPrice.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTID), deletedRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTID), deletedRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.STOCKTYPEID))

          'handle error
          If Not result.Success Then
            ' Only failures that are not validation failures are logged. Every failure is still
            ' flagged on the row.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\BrokingClientPrice\BrokingClientPrice.List\DataBinder.vb", NameOf(Grid_Save))
            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' Clone copies the grid's columns but no rows, so ErrorData keeps the column order
            ' that Refresh_Grid relies on when it copies ItemArray by position.
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            ' ImportRow copies the row's values together with the error text and flag just set, so
            ' Refresh_Grid can restore them.
            screenFields.Grid.ErrorData.ImportRow(deletedRow)


            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1

          End If
        Next

        'MODIFIED rows
        For Each changedRow As DataRow In screenFields.Grid.Data.AsEnumerable().Where(
                      Function(row As DataRow)
                        ' Only rows with HasChanged True and IsDeleted False are saved. A null in
                        ' either flag makes the whole expression null, which GetValueOrDefault
                        ' turns into False, so such a row is skipped. Deleted rows were already
                        ' handled above.
                        Return (row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                               ).GetValueOrDefault()
                      End Function
                  ).Select(
                      Function(row As DataRow) row
                  )

          ' Sends commission and item price, both excluding VAT, keyed by product and selling
          ' client.
          Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.BrokingClientPrice.Save(changedRow.Field(Of Decimal?)(Common.DAL.Silos.BrokingClientPrice.Fields.COMMISSIONEXCVAT), changedRow.Field(Of Decimal?)(Common.DAL.Silos.BrokingClientPrice.Fields.ITEMPRICEEXCVAT), changedRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTID), changedRow.Field(Of Integer?)(Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTID))

          'handle error
          If Not result.Success Then
            ' Failure handling matches the deletion loop, so failed edits also reach ErrorData and
            ' are shown again after the next refresh.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\BrokingClientPrice\BrokingClientPrice.List\DataBinder.vb", NameOf(Grid_Save))
            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(changedRow)


            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1

          End If
        Next

      End If

      ' Failed rows stay flagged in Grid.Data and copied in ErrorData until a refresh merges them
      ' back in.
      Return screenFields.Grid.IsSuccess()
    End Function

#End Region 'Grid Data


  End Class
End Namespace
