' Loads and binds the data for a grid of sales order lines with short quantities, and prepares the
' filter panel that drives that load. RefreshMainFilters fills every filter combo box and, on
' first load, sets the filter defaults. It runs with events suppressed, so setting values fires no
' handlers. Refresh_Grid then reads the current filter values, fetches the rows and adds
' client-side status columns. It replays any row errors left on the grid from an earlier save
' attempt. The three display-value setters turn the stored client, product and supplier IDs into
' the names shown in their selectors.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Siloed
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.SalesOrderLine_ShortQty.List.DataSources
Imports CloudStreet.WinForms.Helpers

Namespace SalesOrderLine_ShortQty.List
  ''' <summary>
  ''' Keeps no data of its own beyond the configuration it is given; every control and ID it reads
  ''' or writes is reached through _cfg.Fields.
  ''' </summary>
  Public Class DataBinder
#Region " Methods : Constructors "
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
#End Region
    ''' <summary>
    ''' The shared screen configuration. It supplies the filter controls, the grid, the
    ''' initialisation and spawn state, and the DataBinder used for filter validation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Separate from .Grid.IsDirty, which Refresh_Grid sets; nothing shown in this class changes
    ''' this property.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#Region "Refresh Methods"

    ''' <summary>
    ''' Reloads the grid from the current filter values and then overlays pending error rows. The
    ''' grid's ErrorData is consumed and cleared on every call, so each set of errors is shown only
    ''' once.
    ''' </summary>
    Public Sub Refresh_Grid()

      With _cfg.Fields
        ' Populate the Grid cache

        Grid_DATA.CacheItem = RENNONOR.DataLayer.SalesOrderLine_ShortQty.Get(.OrderDateFromFilterDatePicker.Value,
                                                                                     .OrderDateToFilterDatePicker.Value,
                                                                                     .AccountManagerUIDFilterComboBox.SelectedValue,
                                                                                     .ClientID,
                                                                                     .ProductID,
                                                                                     .StockTypeIDFilterComboBox.SelectedValue,
                                                                                     .FilterOrderStatusIDFilterComboBox.SelectedValue,
                                                                                     .DispatchDateFromFilterDatePicker.Value,
                                                                                     .DispatchDateToFilterDatePicker.Value,
                                                                                     .ProducerIDFilterComboBox.SelectedValue,
                                                                                     .ProductCategoryIDFilterComboBox.SelectedValue,
                                                                                     .ProductTypeIDFilterComboBox.SelectedValue,
                                                                                     .SupplierID)

        ' Throws before the grid is touched, so a failed load leaves the previous grid contents
        ' and permissions in place.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
        ' The Edit permission set here takes effect only when ApplyPermissionType runs at the end
        ' of this method, after the grid has its new data.
        .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        Dim binderData As DataTable = Grid_DATA.CacheItem.Data

        ' These five status columns exist only on the client and are not part of the fetched data.
        ' They must be added before error rows are replayed. Error rows carry the same columns,
        ' and their ItemArray is copied position by position into rows of this table.
        Dim colIsValid = New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
          .DefaultValue = True
        }
        binderData.Columns.Add(colIsValid)
        Dim colIsDeleted = New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False
        }
        binderData.Columns.Add(colIsDeleted)
        Dim colHasChanged = New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False
        }
        binderData.Columns.Add(colHasChanged)
        Dim colErrorFlag = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False
        }
        binderData.Columns.Add(colErrorFlag)
        Dim colErrorText = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
          .DefaultValue = ""
        }
        binderData.Columns.Add(colErrorText)


        ' ErrorData holds rows from an earlier failed save. A row with a SalesOrderLineID refers
        ' to an existing line, and one without an ID is a new line that was never saved.
        If .Grid.ErrorData IsNot Nothing Then
          Dim cantDisplayRowsError As New List(Of String)
          For Each errorRow As DataRow In .Grid.ErrorData.Rows
            Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
            If id.HasValue Then
              ' Row IDs are compared as nullable integers. A fetched row with a null ID yields
              ' Nothing in the comparison and is never matched.
              Dim existingRows = From row As DataRow In binderData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = id Select row
              ' The errored line is no longer in the freshly fetched data. Its error cannot be
              ' shown, so it is kept for the message box, trimmed to the part of the error text
              ' that starts at the first "*".
              If Not existingRows.Any Then
                Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                cantDisplayRowsError.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {id}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) & vbNewLine}")
              Else
                'row exists, refresh data
                binderData.Rows(binderData.Rows.IndexOf(existingRows(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              ' An unsaved new row is put back at the top with its values and error flags, and is
              ' left in the Added state. The grid still treats it as pending.
              Dim newrow = binderData.NewRow()
              newrow.ItemArray = errorRow.ItemArray
              'Do not accept changes.
              binderData.Rows.InsertAt(newrow, 0)
            End If


          Next
          If cantDisplayRowsError.Count > 0 Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(
                                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                  $"Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, cantDisplayRowsError.ToArray)}", False)
          End If
          ' The error button is disabled but visible when at least one error row was placed on the
          ' grid, and hidden when none could be. For example, with 3 error rows where one ID no
          ' longer exists, 3 > 1 gives Disabled. With 2 error rows whose IDs are both gone, 2 > 2
          ' is false, so the button is hidden.
          If .Grid.ErrorData.Rows.Count > cantDisplayRowsError.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' Replayed error rows mean the grid still holds unsaved changes, so it is marked dirty
          ' even if every error row was dropped.
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          .Grid.IsDirty = False
        End If
        ' Cleared before RefreshGrid, so the same errors are not replayed on the next refresh.
        .Grid.ErrorData = Nothing
        .Grid.RefreshGrid(binderData, Nothing)
        .Grid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Fills every filter combo box and sets the filter defaults on first load. It also loads the
    ''' category list for the selected product type and sets the display names for the ID-based
    ''' selectors. Finally it shows or hides the filter button depending on whether the filter dates
    ''' are within range.
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        ' Events are suppressed so that setting SelectedValue and Value below fires no change
        ' handlers, which could otherwise reload data or cascade between filters. The Finally
        ' block turns suppression off again even when a data call throws.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        Try

        ' On the first call, before the screen is initialised, every filter is blanked. The
        ' defaults below are then applied on top of this clean state.
        If Not _cfg.IsInitialised Then
          .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
          .ClientID = Nothing
          .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
          .StockTypeIDFilterComboBox.SelectedValue = Nothing
          .ProductTypeIDFilterComboBox.SelectedValue = Nothing
          .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
          .ProductID = Nothing
          .ProducerIDFilterComboBox.SelectedValue = Nothing
          .SupplierID = Nothing
          .OrderDateFromFilterDatePicker.Value = Nothing
          .OrderDateToFilterDatePicker.Value = Nothing
          .DispatchDateFromFilterDatePicker.Value = Nothing
          .DispatchDateToFilterDatePicker.Value = Nothing

        End If

        '==================================================================================================================
        FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = RENNONOR.DataLayer.SalesOrderStatus.Get
        If Not FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
        .FilterOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Data,
                                            SalesOrderStatus.Fields.ORDERSTATUSID,
                                            SalesOrderStatus.Fields.ORDERSTATUSNAME)
        ' -1 is set only on first load and only when the screen was not opened with a spawn call
        ' value. This leaves any spawned status filter as it was.
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .FilterOrderStatusIDFilterComboBox.SelectedValue = -1
        End If

        '==================================================================================================================
        FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
        If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
        .AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data,
                                            DBUser_SimpleList.Fields.DBUSERID,
                                            DBUser_SimpleList.Fields.DISPLAYNAME)

        '==================================================================================================================
        FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
        If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
        .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data,
                                            StockType.Fields.STOCKTYPEID,
                                            StockType.Fields.STOCKTYPENAME)

        '================================================================================================================== .ProductTypeID
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
        If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
        .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data,
                                             ProductType_SimpleList.Fields.PRODUCTTYPEID,
                                             ProductType_SimpleList.Fields.PRODUCTTYPENAME)

        '================================================================================================================== .ProducerID
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
        If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
        .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data,
                                            Producer_List.Fields.PRODUCERID,
                                            Producer_List.Fields.PRODUCERNAME)

        'Add default values
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' Defaults the order-from date to seven days before SysDate; for example, a SysDate on
          ' the 15th gives the 8th. The null-conditional call leaves the picker empty if SysDate
          ' is Nothing.
          .OrderDateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-7)
        End If

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Enable .CategoryID control
        If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          '==================================================================================================================  
          FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False) 'An error occured while attempting to retrieve requested data below, please try again.  
          .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data,
                                               QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID,
                                               QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        Else
          .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        '================================================================================================================== .ClientName Filter
        ClientIDFilterSelector_SetDisplayValue()
        ' Each of these setters calls its search only when the matching ID has a value, so unset
        ' filters cost no data calls.
        ProductIDFilterSelector_SetDisplayValue()
        SupplierIDFilterSelector_SetDisplayValue()

        Finally
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try

        ' Checked after events are re-enabled and after all defaults are applied. The button
        ' therefore reflects the final filter values, including the default order-from date.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledAndVisible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        End If

      End With
    End Sub

#End Region

    ''' <summary>
    ''' Returns False as soon as any of the four date pickers holds a value outside its own MinValue
    ''' and MaxValue range. An empty picker always passes, so all-empty filters are valid.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        If .OrderDateFromFilterDatePicker.Value.HasValue AndAlso .OrderDateFromFilterDatePicker.Value < .OrderDateFromFilterDatePicker.MinValue Then Return False
        If .OrderDateFromFilterDatePicker.Value.HasValue AndAlso .OrderDateFromFilterDatePicker.Value > .OrderDateFromFilterDatePicker.MaxValue Then Return False

        If .OrderDateToFilterDatePicker.Value.HasValue AndAlso .OrderDateToFilterDatePicker.Value < .OrderDateToFilterDatePicker.MinValue Then Return False
        If .OrderDateToFilterDatePicker.Value.HasValue AndAlso .OrderDateToFilterDatePicker.Value > .OrderDateToFilterDatePicker.MaxValue Then Return False

        If .DispatchDateFromFilterDatePicker.Value.HasValue AndAlso .DispatchDateFromFilterDatePicker.Value < .DispatchDateFromFilterDatePicker.MinValue Then Return False
        If .DispatchDateFromFilterDatePicker.Value.HasValue AndAlso .DispatchDateFromFilterDatePicker.Value > .DispatchDateFromFilterDatePicker.MaxValue Then Return False

        If .DispatchDateToFilterDatePicker.Value.HasValue AndAlso .DispatchDateToFilterDatePicker.Value < .DispatchDateToFilterDatePicker.MinValue Then Return False
        If .DispatchDateToFilterDatePicker.Value.HasValue AndAlso .DispatchDateToFilterDatePicker.Value > .DispatchDateToFilterDatePicker.MaxValue Then Return False

        Return True
      End With
    End Function

#Region "Filter Display Value Setters"
    ''' <summary>
    ''' Shows the client name for the stored ClientID. ClientID itself is never changed here. If the
    ''' search returns no rows, only the displayed name is cleared, and the ID filter still applies
    ''' to Refresh_Grid.
    ''' </summary>
    Public Sub ClientIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID.HasValue Then
          Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim data As DataTable = searchResult.Data
          If GeneralHelpers.IsNotEmpty(data) Then
            ' Only the first row is used. The search is given just the ID, so any further rows are
            ' ignored.
            .ClientIDFilterSelector.Value = data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
          Else
            .ClientIDFilterSelector.Value = Nothing
          End If
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same pattern as the client setter: the product's full name is looked up by ProductID. When
    ''' nothing is found, the display is cleared but ProductID is kept.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .ProductID.HasValue Then
          Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim data As DataTable = searchResult.Data
          If GeneralHelpers.IsNotEmpty(data) Then
            .ProductIDFilterSelector.Value = data.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString
          Else
            .ProductIDFilterSelector.Value = Nothing
          End If
        Else
          .ProductIDFilterSelector.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same pattern as the client setter: the supplier name is looked up by SupplierID. When the
    ''' search returns no rows, the display is cleared but SupplierID is kept.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .SupplierID.HasValue Then
          Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim data As DataTable = searchResult.Data
          If GeneralHelpers.IsNotEmpty(data) Then
            .SupplierIDFilterSelector.Value = data.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
          Else
            .SupplierIDFilterSelector.Value = Nothing
          End If
        Else
          .SupplierIDFilterSelector.Value = Nothing
        End If
      End With
    End Sub

#End Region

  End Class
End Namespace
