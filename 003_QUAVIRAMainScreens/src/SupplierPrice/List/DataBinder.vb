Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.SupplierPrice.List.Fields.Grid_Columns
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace SupplierPrice.List
Public Class DataBinder
  
#Region "Data"

  Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region "Methods"

#Region "Refresh"

  Public Sub Refresh_Grid()

#Region "Comments"

    'This refresh screen takes what is the filters on the filter panel
    'filters down to whats currently selected/entered on the filters
    'and re-initializes the grid

#End Region

#Region "Initialize Variables"

    'get a variable reference to the filter and/or selector controls
    '-----------------------------------------------------------------
    With _cfg.Fields
#End Region

#Region "Refresh Silo Calls"
      '-----------------------------------------------------------------
      RefreshGridCombos_Grid()
#End Region

#Region "Refresh DataBind Calls"
      '-----------------------------------------------------------------
      RefreshGridCombos_Grid()
#End Region

#Region "Refresh Grid Data"
      '-----------------------------------------------------------------
      'this step retrieves base silo data by the screen filters
      'filters on the filter panel or dialogues are not applied
      Grid_DATA.CacheItem =
        RENNONOR.DataLayer.SupplierPrice_List.Get(
          .DBSearchTextFilterTextBox.Value, Nothing,
          False, .ProducerIDFilterComboBox.SelectedValue,
                                                            .ProductID,
                                               .ProductTypeIDFilterComboBox.SelectedValue,
                                               .StockTypeIDFilterComboBox.SelectedValue,
                                               .SupplierID,
                                               .SupplierQuoteIDFilterComboBox.SelectedValue)
      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
#End Region

#Region "Add unbound columns to the source data"

      'add any columns to the data that will be bound to local
      'function or operations.

      Dim gridData As DataTable = Grid_DATA.CacheItem.Data
      With gridData
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        'add the field that has the error text
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      End With
#End Region

#Region "Sink Errors To Grid and close"

      If .Grid.ErrorData IsNot Nothing Then
        Dim errorList As New List(Of String)
        For Each errorRow As DataRow In .Grid.ErrorData.Rows
          Dim current_id As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.SupplierPriceID.ColumnName)
          If current_id IsNot Nothing Then

            'get matching existing row
            Dim rows = (From row As DataRow In
                        gridData.Rows
                        Where row.Field(Of Int32?)(Fields.Grid_Columns.SupplierPriceID.ColumnName) = current_id)

            If Not rows.Any Then
              'no rows found, do not sink data, store error and continue
              Dim errorString As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SupplierPriceID.ColumnName, current_id, vbCrLf,
              errorString.Substring(errorString.IndexOf("*")) + vbCrLf))
              Continue For

            End If

            'update existing row
            'when fixing more that one duplicate on the grid, this
            'can mean a row affected by the error has already been fixed
            'and is now an updated row and not a new row and should
            'overwrite the already fixed row, else the wrong row will
            'updated when attempting to fix that row
            gridData.Rows(gridData.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray

          Else
            'add new row
            Dim newRow = gridData.NewRow
            newRow.ItemArray = errorRow.ItemArray
            gridData.Rows.InsertAt(newRow, 0)

          End If
        Next
        If errorList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}", False)
        If .Grid.ErrorData.Rows.Count > errorList.Count Then
          'can't close screen as there are rows that still error
          'and are not related to pre-existing data
          COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit

        Else
          COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disable

        End If
        .Grid.IsInsertable = False
        .Grid.IsDirty = True

      Else
        COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disable
        .Grid.IsInsertable = True
        .Grid.IsDirty = False

      End If

#End Region

#Region "Refresh Grid"
      '-----------------------------------------------------------------
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(gridData, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
#End Region

    End With 'end with for this refresh method

  End Sub

  Private Sub RefreshGridCombos_Grid()

#Region "Comments"

    '----------------------------------------------------------------------
    'this refresh routine is seperate from the RefreshGrid routine as 
    'both can occure seperatly.  For example the refresh button will 
    'refresh the main filters for the grid as well as the grid data and
    'the grid column combos or just a refresh call from a child entity
    'where an efficiency can be granted by not refreshing the combo
    'source data on changes to the child entity.

#End Region

    With _cfg.Fields

#Region "Refresh Silo Calls"
      '-----------------------------------------------------------------
#End Region

#Region "Refresh DataBind Calls"
      '-----------------------------------------------------------------
#End Region

#Region "Refresh Grid Combo Box Source Data Code"
      '-----------------------------------------------------------------
      'note the check nothing validation is required otherwise the current cell value
      'will be wiped. See SetComboData method on Grid for more information.
      Grid_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(False)
      If Not Grid_DATA.SupplierID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.SupplierID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.SupplierID, Grid_DATA.SupplierID_CACHEITEM?.Data)
      Grid_DATA.SupplierQuoteID_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False , Nothing, Nothing, Nothing)
      If Not Grid_DATA.SupplierQuoteID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.SupplierQuoteID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.SupplierQuoteID, Grid_DATA.SupplierQuoteID_CACHEITEM?.Data)
      Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False , False , Nothing, Nothing)
      If Not Grid_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ProductID_CACHEITEM)
      .Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)
#End Region

    End With

  End Sub

  Public Sub RefreshMainFilters()

    With _cfg.Fields
      'this will cause the filter changed 
      WFSV.IsSuppressEvents = True
      Try

      'clear filters only when not initialized
      If Not _cfg.IsInitialised Then
        'clear textbox filters
        .DBSearchTextFilterTextBox.Value = Nothing

        'clear combobox filters
        .StockTypeIDFilterComboBox.SelectedValue = Nothing
        .SupplierID = Nothing
        .SupplierQuoteIDFilterComboBox.SelectedValue = Nothing
        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        .ProductID = Nothing
        .ProducerIDFilterComboBox.SelectedValue = Nothing

      End If

#Region "StockTypeID Refresh"

    'get source data
    FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
    If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False)

    'initialise combobox
    .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, StockType.Fields.StockTypeID, StockType.Fields.StockTypeName)


    'set initial value
    If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then .StockTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockTypeID

    End If

#End Region

#Region "SupplierID Refresh"

    'set initial value
    If Not _cfg.IsInitialised Then
      If _cfg.SpawnParameters.HasSpawnCallValue Then .SupplierID = _cfg.SpawnParameters.SupplierID

    End If

#End Region

#Region "ProductTypeID Refresh"

    'get source data
    FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
    If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)

    'initialise combobox
    .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.ProductTypeID, ProductType_SimpleList.Fields.ProductTypeName)

#End Region

#Region "ProducerID Refresh"

    'get source data
    FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
    If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)

    'initialise combobox
    .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.ProducerID, Producer_List.Fields.ProducerName)

#End Region

#Region "SupplierQuote Refresh"

      If .SupplierID IsNot Nothing Then

        FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, .SupplierID, Nothing)
        If Not FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM, False, False)
        .SupplierQuoteIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteName)

        If Not _cfg.IsInitialised Then
          If _cfg.SpawnParameters.HasSpawnCallValue Then .SupplierQuoteIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SupplierQuoteID

        End If
        .SupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

      Else
        .SupplierQuoteIDFilterComboBox.SelectedValue = Nothing
        .SupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.HideEdit

      End If

#End Region
      
#Region "ProductID Refresh"

      'set initial value
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductID = _cfg.SpawnParameters.ProductID

      End If

#End Region

#Region "Set Selector Caption"

      SupplierIDFilterSelector_SetDisplayValue()
      ProductIDFilterSelector_SetDisplayValue()
#End Region

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType =
          PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType =
          PermissionType.Disable
      End If

    End With

  End Sub

#End Region

#Region "Filters Is Selected Or Is Valid"

  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields
      If Not Filters_IsSelected() Then Return False

      Return True

    End With

  End Function

  Public Function Filters_IsSelected() As Boolean
    With _cfg.Fields

      .Filter_ValidationLabel.Caption = ""

      If .DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True

      If .StockTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

      If .SupplierID IsNot Nothing Then Return True

      If .SupplierQuoteIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

      If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

      If .ProductID IsNot Nothing Then Return True

      If .ProducerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

      .Filter_ValidationLabel.Caption = "Please select at least one filter"
      Return False
    End With
  End Function
#End Region

#Region "SupplierID Selector Set DisplayValue"

  Public Sub SupplierIDFilterSelector_SetDisplayValue()

    With _cfg.Fields
      If .SupplierID IsNot Nothing Then
        'get the underlying datatable with the select
        Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data

        'if exists then set the display text
        If GeneralHelpers.IsNotEmpty(dt) Then
          .SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(
            Supplier_Search.Fields.SupplierName).ToString
        Else 'no data only key is stored, this is a failed to locate exception
          .SupplierIDFilterSelector.Value = Nothing

        End If
      Else 'not a valid integer number for the id, clear the selector caption
        .SupplierIDFilterSelector.Value = Nothing

      End If
    End With

  End Sub

#End Region

#Region "ProductID Selector Set DisplayValue"

  Public Sub ProductIDFilterSelector_SetDisplayValue()

    With _cfg.Fields
      If .ProductID IsNot Nothing Then
        'get the underlying datatable with the select
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing,
                                              False, False, False, False,
                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                              False, False, False, False)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data

        'if exists then set the display text
        If GeneralHelpers.IsNotEmpty(dt) Then
          .ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(
          Product_Search.Fields.ProductFullName).ToString
        Else 'no data only key is stored, this is a failed to locate exception
          .ProductIDFilterSelector.Value = Nothing

        End If
      Else 'not a valid integer number for the id, clear the selector caption
        .ProductIDFilterSelector.Value = Nothing

      End If
    End With

  End Sub

#End Region

#Region "Grid Save"

  Public Function Grid_Save() As Boolean

    Try


      With _cfg.Fields

        'if we have a dirty grid then save the changes
        If .Grid.IsDirty Then

#Region "Reset Initial Counts"

          'in grid status mode, the caption error/success counts are displayed
          'reset them here an track total counts for the save
          .Grid.ResetCounts()

#End Region

#Region "Save Deleted Rows"

          For Each deletedRow As DataRow In (From dr As DataRow In .Grid.Data
                                             Where dr.Field(Of Boolean?)(
                                               Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault)

            Dim result As ProcResult = RENNONOR.DataLayer.SupplierPrice.Delete(deletedRow.Field(Of Int32?)(SupplierPrice_List.Fields.SupplierPriceID))

            If Not result.Success Then

#Region "Log Screen Error"

              If result.IsNotValidation Then MainForm.LogScreenProcResultError(result,
                           "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SupplierPrice\SupplierPrice.List\DataBinder.vb", "Grid_Save")

#End Region

              'update row with info to display in a grid error modal
              deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
              deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              'import the changed row to error data, this is shown in the error modal
              If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone 'get the cloned data source on first error only
              .Grid.ErrorData.ImportRow(deletedRow)

              'count the error for status display
              .Grid.ErrorCount += 1

            Else
              .Grid.SuccessCount += 1

            End If
          Next
#End Region

#Region "Save Changed Rows"

          'get all the changed records
          For Each changedRow As DataRow In (From cr As DataRow In .Grid.Data
                                             Where
                                             cr.Field(Of Boolean?)(
                                               Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) And
                                             Not cr.Field(Of Boolean?)(
                                               Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName))



            Dim result As ProcResult = RENNONOR.DataLayer.SupplierPrice.Save(
              changedRow.Field(Of Decimal?)(SupplierPrice_List.Fields.BatchPrice),
              changedRow.Field(Of Int32?)(SupplierPrice_List.Fields.BatchSize),
              changedRow.Field(Of Int32?)(SupplierPrice_List.Fields.ProductID),
              changedRow.Field(Of Int32?)(SupplierPrice_List.Fields.SupplierPriceID),
              changedRow.Field(Of Int32?)(SupplierPrice_List.Fields.SupplierQuoteID))

            If Not result.Success Then

#Region "Log Screen Error"

              If result.IsNotValidation Then MainForm.LogScreenProcResultError(result,
                           "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SupplierPrice\SupplierPrice.List\DataBinder.vb", "Grid_Save")

#End Region

              'update row with info to display in a grid error modal
              changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
              changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              'import the changed row to error data, this is shown in the error modal
              If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone 'get the cloned data source on first error only
              .Grid.ErrorData.ImportRow(changedRow)

              'count the error for status display
              .Grid.ErrorCount += 1

            Else
              .Grid.SuccessCount += 1

            End If
          Next
#End Region

        End If

        Return .Grid.IsSuccess

      End With

    Finally

    End Try

  End Function

#End Region

#End Region
End Class
End Namespace
