' Loads the dispatch list screen. It fetches dispatch orders and their order lines using the
' filter panel values, merges any error rows the grid is still holding back into the fetched
' orders, and hands both tables to the grid. RefreshMainFilters fills the filter combo boxes and
' applies defaults only before the screen is initialised. Filters_IsValid then decides whether the
' filter button is enabled. All members work through the shared configuration's Fields and store
' query results in Grid_DATA and FILTER_PANEL_DATA.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.DAL.Structures
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Enums.GlobalEnumerations

Namespace SalesOrder_Dispatch.List
Public Class DataBinder

  ''' <summary>
  ''' The configuration supplies the screen fields, the initialisation flag and the spawn
  ''' parameters, and it exposes this binder again as _cfg.DataBinder.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

  ''' <summary>
  ''' Rebuilds the grid from two queries, the order list and the order lines. Both queries must
  ''' succeed before the grid is touched, because any failure throws before RefreshGrid runs.
  ''' </summary>
  Public Sub Refresh_Grid()

    With _cfg.Fields

      ' The order query uses every filter, including the scheduled date range and the delivery
      ' method.
      Grid_DATA.CacheItem = DataLayer.SalesOrder_DispatchList.Get(
        .ScheduledFromDateFilterDatePicker.Value _
      , .ScheduledToDateFilterDatePicker.Value _
      , .ClientID _
      , .DeliveryLocationIDFilterComboBox.SelectedValue _
      , .DispatchLocationIDFilterComboBox.SelectedValue _
      , .IsDispatchCheckOutFilter _
      , .SalesOrderNoFilterTextBox.Value _
      , .FilterSaleLocationIDFilterComboBox.SelectedValue _
      , .DeliveryMethodIDFilterComboBox.SelectedValue
      	)

      ' Throwing with the failed cache item passes its result details to the screen's error
      ' handling.
      If Not Grid_DATA.CacheItem.Success Then
        Throw New ScreenDataException(Grid_DATA.CacheItem)
      End If
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
      Dim DataTableLoadData As DataTable = Grid_DATA.CacheItem.Data

      ' The line query passes Nothing or False for several arguments and takes no date range or
      ' delivery method. It can therefore return lines for orders outside the order query's date
      ' filter, and pairing lines with orders is left to RefreshGrid.
      Grid_DATA.ChildCacheItem = DataLayer.SalesOrderLine_List.Get(
        .ClientID _
      , Nothing _
      , .DeliveryLocationIDFilterComboBox.SelectedValue _
      , .DispatchLocationIDFilterComboBox.SelectedValue _
      , False _
      , .IsDispatchCheckOutFilter _
      , Nothing _
      , .SalesOrderNoFilterTextBox.Value _
      , .FilterSaleLocationIDFilterComboBox.SelectedValue
      	)

      If Not Grid_DATA.ChildCacheItem.Success Then
        Throw New ScreenDataException(Grid_DATA.ChildCacheItem)
      End If
      Dim DataTableLoadChildData As DataTable = Grid_DATA.ChildCacheItem.Data

      ' ++++++++++++++++++++++++++++++++++++++++++ Add standard grid columns
      DataTableLoadData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      ' These state columns are added after the fetch. The error merge below copies whole
      ' ItemArrays, so this column set and order must match the layout of the grid's error data.
      DataTableLoadData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      DataTableLoadData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      DataTableLoadData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      DataTableLoadData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Error rows left in the grid are merged into the fresh data so their flags and text stay
      ' visible.
      If .Grid.ErrorData IsNot Nothing Then
        Dim ErrorRowsSkipped As New List(Of String)
        For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
          ' A row with a SalesOrderID stands for an existing order and replaces the fetched copy.
          ' A row without one is a new row and is inserted instead.
          Dim filterSalesOrderId As Integer? = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName)
          If filterSalesOrderId IsNot Nothing Then
            Dim data = From row As DataRow In DataTableLoadData.Rows
                       Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName) = filterSalesOrderId
                       Select row

            ' If the order is no longer in the fetched data, the row cannot be shown, so its ID
            ' and its error text from the first "*" onward are collected for a single message.
            If Not data.Any Then
              Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ErrorRowsSkipped.Add($"{Fields.Grid_Columns.SalesOrderID.ColumnName}: {filterSalesOrderId}{vbNewLine}{ErrorText.Substring(ErrorText.IndexOf("*")) + vbNewLine & String.Empty}")
            Else
              ' The whole fetched row is overwritten, so the grid shows the user's edited values
              ' together with the error columns, not the database values.
              DataTableLoadData.Rows(DataTableLoadData.Rows.IndexOf(data(0))).ItemArray = ErrorRow.ItemArray
            End If
          Else
            Dim NewRow As DataRow = DataTableLoadData.NewRow
            NewRow.ItemArray = ErrorRow.ItemArray
            ' New, unsaved rows are placed at the top of the grid.
            DataTableLoadData.Rows.InsertAt(NewRow, 0)
          End If
        Next
        If ErrorRowsSkipped.Count > 0 Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, ErrorRowsSkipped.ToArray())}", False)
        End If
        ' The error button is usable only if at least one error row was placed. For example, 3
        ' error rows with 1 skipped gives READONLY, and 3 with 3 skipped gives DISABLED.
        If .Grid.ErrorData.Rows.Count > ErrorRowsSkipped.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.READONLY
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DISABLED
        End If
        ' Merged error rows are unsaved changes, so the grid is marked dirty. Without error data,
        ' the freshly loaded grid is clean.
        .Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DISABLED
        .Grid.IsDirty = False
      End If

      ' Clearing the error data stops the next refresh from merging the same rows again.
      .Grid.ErrorData = Nothing

      .Grid.RefreshGrid(DataTableLoadData, DataTableLoadChildData)

      ' Permissions are applied last so the EDIT runtime type and the error button setting take
      ' effect on the refreshed grid.
      .Grid.ControlPermissions.ApplyPermissionType()

    End With

  End Sub


  ''' <summary>
  ''' Reloads every filter combo box's items. On first load it also resets all filter values and
  ''' applies defaults, then enables the filter button from Filters_IsValid.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields

      ' Events are suppressed while values and items change, so combo and selector handlers do not
      ' fire mid-load. The Finally block turns them back on even if a query throws.
      WFSV.IsSuppressEvents = True
      Try
      ' The filters are reset only before initialisation, so a later reload keeps the user's
      ' current choices.
      If Not _cfg.IsInitialised Then
        .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
        .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
        .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
        .DeliveryMethodIDFilterComboBox.SelectedValue = Nothing
        .ClientID = Nothing
        .SalesOrderNoFilterTextBox.Value = Nothing
        .ScheduledFromDateFilterDatePicker.Value = Nothing
        .ScheduledToDateFilterDatePicker.Value = Nothing
        .IsDispatchCheckOutFilter = False
      End If

      ' The dispatch and delivery combos use identical query arguments but keep separate cache
      ' items.
      FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = DataLayer.Location_SimpleList.Get(False, False, False, True, False, True,
                                                                                        False, False)

      If Not FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM)
      End If
      .DispatchLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' A fixed default dispatch location is chosen only on a fresh, non-spawned open.
          ' Filters_IsValid requires a dispatch location, so this default lets the first filter
          ' run pass the check.
          .DispatchLocationIDFilterComboBox.SelectedValue = 3
        End If
      End If

      FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = DataLayer.Location_SimpleList.Get(False, False, False, True, False, True,
                                                                                         False, False)

      If Not FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM)
      End If
      .DeliveryLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

      FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = DataLayer.Location_CompositeList.Get()

      If Not FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM)
      End If
      .FilterSaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONNAME)

      FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryMethod_List.Get(False)

      If Not FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM)
      End If
      .DeliveryMethodIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DeliveryMethod_List.Fields.DELIVERYMETHODID, QUAVIRA.Common.DAL.Silos.DeliveryMethod_List.Fields.DELIVERYMETHODNAME)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' A spawned screen keeps the False set by the reset above. Only a normal first open
          ' defaults this filter to True.
          .IsDispatchCheckOutFilter = True
        End If
      End If

      ' The client selector's display text is refreshed from ClientID while events are still
      ' suppressed.
      ClientIDFilterSelector_SetDisplayValue()

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' This check runs after events are restored and uses the combo values just initialised.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DISABLED
      End If

    End With

  End Sub


  ''' <summary>
  ''' Returns False at the first failing rule. Only the dispatch location is required. The order
  ''' number and both dates are optional and are only checked against their own controls' Min and
  ''' Max. A From date later than the To date is not checked.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields

      If Not .DispatchLocationIDFilterComboBox.SelectedValue.HasValue Then
        Return False
      End If

      ' An empty order number skips both range checks.
      If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
        Return False
      End If
      If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
        Return False
      End If

      If .ScheduledFromDateFilterDatePicker.Value.HasValue AndAlso .ScheduledFromDateFilterDatePicker.Value < .ScheduledFromDateFilterDatePicker.MinValue Then
        Return False
      End If
      If .ScheduledFromDateFilterDatePicker.Value.HasValue AndAlso .ScheduledFromDateFilterDatePicker.Value > .ScheduledFromDateFilterDatePicker.MaxValue Then
        Return False
      End If

      If .ScheduledToDateFilterDatePicker.Value.HasValue AndAlso .ScheduledToDateFilterDatePicker.Value < .ScheduledToDateFilterDatePicker.MinValue Then
        Return False
      End If
      If .ScheduledToDateFilterDatePicker.Value.HasValue AndAlso .ScheduledToDateFilterDatePicker.Value > .ScheduledToDateFilterDatePicker.MaxValue Then
        Return False
      End If

      Return True

    End With

  End Function


  ''' <summary>
  ''' Shows the client name for the current ClientID by searching clients by ID and taking the first
  ''' row's name. An empty result or no ID clears the selector, and a failed search throws.
  ''' </summary>
  Public Sub ClientIDFilterSelector_SetDisplayValue()

    With _cfg.Fields

      If .ClientID IsNot Nothing Then
        Dim searchResult = DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim Data = searchResult.Data
        If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(Data) Then
          .ClientIDFilterSelector.Value = Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      Else
        .ClientIDFilterSelector.Value = Nothing
      End If

    End With

  End Sub


End Class
End Namespace
