' Loads a sales-order-line analysis screen: it refreshes two data grids from the same set of
' filter values, fills the filter panel's lookup lists and defaults, checks the filters, and shows
' names for the client, product and supplier IDs chosen as filters. Every method reads and writes
' controls through the configuration passed to the constructor, so the filter panel, the grids and
' the spawn parameters are state shared by all of them. RefreshMainFilters is expected to run
' before either grid refresh, because the refreshes read the filter controls it fills and
' defaults. Both grid refreshes fetch rows, add client-side state columns, merge back any rows
' held in the grid's ErrorData, then rebind the grid and apply its permissions. Any data-layer
' call that reports failure is turned into a ScreenDataException, which stops the method at that
' point.
#Region " Directives "

Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports Security = CloudStreet.WinForms.Security

#End Region

Namespace SalesOrderLine_SalesAnalysis.Details
''' <summary>
''' Holds no data of its own apart from the configuration; every value it reads or sets lives on the
''' controls exposed by that configuration's Fields.
''' </summary>
Public Class DataBinder
#Region " Private Variables "
  ''' <summary>
  ''' Source of the filter controls, grids, IsInitialised flag, SpawnParameters and DataBinder used
  ''' by every method here; it is set once and never replaced.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "
  ''' <summary>
  ''' Only stores the configuration; no data is loaded until one of the refresh methods is called.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region " Properties "
  Public Property IsDirty As Boolean = False

#End Region

#Region " Functions "
  ''' <summary>
  ''' Rebuilds the main grid from the current filter values, keeping any rows the grid had stored in
  ''' ErrorData so their values and error state reappear after the reload.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      ' Arguments are positional, so their order must match the data-layer method's parameter
      ' list; the email address grid passes the same filters but puts the credit flag later, so
      ' check each call against its own signature.
      Grid_DATA.CacheItem = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.Get(.DateFromFilterDatePicker.Value,
                                    .DateToFilterDatePicker.Value,
                                    .DBSearchTextFilterTextBox.Value,
                                    .AccountManagerUIDFilterComboBox.SelectedValue,
                                    .ClientID,
                                    .ClientPriceGroupIDFilterComboBox.SelectedValue,
                                    .ClientTypeIDFilterComboBox.SelectedValue,
                                    .ColourIDFilterComboBox.SelectedValue,
                                    .IsBiodynamicFilterCheckBox.IsChecked.Value,
                                    .IsCreditFilterCheckBox.IsChecked.Value,
                                    .IsFineWineFilterCheckBox.IsChecked.Value,
                                    .IsOrganicFilterCheckBox.IsChecked.Value,
                                    .IsSparklingFilterCheckBox.IsChecked.Value,
                                    .PaymentMethodIDFilterComboBox.SelectedValue,
                                    .ProducerIDFilterComboBox.SelectedValue,
                                    .ProductCategoryIDFilterComboBox.SelectedValue,
                                    .ProductID,
                                    .ProductSubCategoryIDFilterComboBox.SelectedValue,
                                    .ProductTagIDFilterComboBox.SelectedValue,
                                    .ProductTypeIDFilterComboBox.SelectedValue,
                                    .RegionIDFilterComboBox.SelectedValue,
                                    .SaleByUIDFilterComboBox.SelectedValue,
                                    .StockTypeIDFilterComboBox.SelectedValue,
                                    .SupplierID,
                                    .VarietyIDFilterComboBox.SelectedValue,
                                    .FilterOrderStatusIDFilterComboBox.SelectedValue,
                                    .FilterSaleLocationIDFilterComboBox.SelectedValue,
                                    .IsAgencyFilterCheckBox.IsChecked.Value,
                                    .IsVeganFilterCheckBox.IsChecked.Value,
                                    .IsVegetarianFilterCheckBox.IsChecked.Value,
                                    .IsVindiesFilterCheckBox.IsChecked.Value,
                                    .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value,
                                    .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
                                    .IsDeliveryFilterCheckBox.IsChecked.Value,
                                    .IsNotDeliveryFilterCheckBox.IsChecked.Value,
                                    .DeliveryMethodIDFilterComboBox.SelectedValue,
                                    .MaxProductStrengthFilterTextBox.Value,
                                    .MinProductStrengthFilterTextBox.Value,
                                    .DispatchLocationIDFilterComboBox.SelectedValue,
                                    .IsTilburyDispatchFilterCheckBox.IsChecked.Value)

      ' Failure throws before any grid property is touched, so the grid keeps whatever it showed
      ' before.
      If Not Grid_DATA.CacheItem.Success Then
        Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
      End If

      ' Full runtime permission is set before the rebind, and ApplyPermissionType at the end
      ' pushes it onto the grid.
      .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Full
      Dim dataTable As DataTable = Grid_DATA.CacheItem.Data

      ' These state columns exist only on the client; with the defaults given, every fetched row
      ' starts valid, not deleted and unchanged.
      dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

      ' A fetched row starts with no error flag and an empty error text; only rows copied from
      ' ErrorData below carry error values.
      dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' When ErrorData is set, its rows are merged into the freshly fetched table; when it is
      ' Nothing, the error button is hidden and the grid is marked clean.
      If .Grid.ErrorData IsNot Nothing Then
        Dim errorRows As New List(Of String)

        For Each row As DataRow In .Grid.ErrorData.Rows
          ' The ID is read as nullable because rows in ErrorData can have no ID, and those are
          ' handled as new rows further down.
          Dim iD As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ID.ColumnName)

          If iD.HasValue Then

            ' Looks for the fetched row with the same ID, so that the held row can take its place.
            Dim matchingData As IEnumerable(Of DataRow) = (From dataRow As DataRow In dataTable.Rows
                                                           Where dataRow.Field(Of Integer?)(Fields.Grid_Columns.ID.ColumnName) = iD)

            If matchingData.Any Then
              ' Replaces every value of the first matching fetched row with the held row's values,
              ' error columns included; ItemArray is positional, so ErrorData must have the same
              ' columns in the same order as this table after the five added columns.
              dataTable.Rows(dataTable.Rows.IndexOf(matchingData.ElementAt(0))).ItemArray = row.ItemArray
            Else
              ' A held row whose ID is no longer in the fetched data cannot be shown, so it is
              ' reported in the message instead.
              Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Each report line gives the ID and the error text from its first asterisk onward;
              ' for example, text "Save failed *Price missing" for ID 42 gives "ID: 42" and then
              ' "*Price missing".
              errorRows.Add($"{Fields.Grid_Columns.ID.ColumnName}: {iD}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")}")
            End If
          Else
            ' A held row with no ID is added as a new row at the top, since no fetched row can
            ' match it.
            Dim newRow As DataRow = dataTable.NewRow

            newRow.ItemArray = row.ItemArray
            ' Each insert goes to position 0, so held rows A, B, C with no ID end up in the order
            ' C, B, A above the fetched rows.
            dataTable.Rows.InsertAt(newRow, 0)
          End If
        Next

        ' The message box appears only when at least one held row had an ID that was not found;
        ' rows placed on the grid are not listed.
        If errorRows.Count > 0 Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRows.ToArray)}", False)
        End If

        ' The error button stays visible when any held row was placed on the grid, matched or new;
        ' for example, 3 held rows with 1 unmatched gives 3 > 1, so ReadOnly, while 2 held rows
        ' that are both unmatched gives 2 > 2, so Hidden.
        If .Grid.ErrorData.Rows.Count > errorRows.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If

        ' Restored rows still differ from the stored data, so the grid is flagged dirty after a
        ' merge.
        .Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        .Grid.IsDirty = False
      End If
      ' Cleared after the merge so that a later refresh does not apply the same held rows again.
      .Grid.ErrorData = Nothing

      ' Binds the merged table, then applies the permission types set above.
      .Grid.RefreshGrid(dataTable, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  ''' <summary>
  ''' Same fetch, merge and rebind sequence as Refresh_Grid, applied to the email address grid, with
  ''' OrderContactID as the key that matches held rows to fetched rows.
  ''' </summary>
  Public Sub Refresh_SalesAnalysis_EmailAddressGrid()
    With _cfg.Fields
      ' Same filter values as the main grid, but the credit flag comes after the agency and
      ' Vindies flags here, so a parameter added to one call must be placed to match its own
      ' method's signature.
      SalesAnalysis_EmailAddressGrid_DATA.CacheItem = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.Get(.DateFromFilterDatePicker.Value,
                                                                                         .DateToFilterDatePicker.Value,
                                                                                         .DBSearchTextFilterTextBox.Value,
                                                                                         .AccountManagerUIDFilterComboBox.SelectedValue,
                                                                                         .ClientID,
                                                                                         .ClientPriceGroupIDFilterComboBox.SelectedValue,
                                                                                         .ClientTypeIDFilterComboBox.SelectedValue,
                                                                                         .ColourIDFilterComboBox.SelectedValue,
                                                                                         .IsBiodynamicFilterCheckBox.IsChecked.Value,
                                                                                         .IsFineWineFilterCheckBox.IsChecked.Value,
                                                                                         .IsOrganicFilterCheckBox.IsChecked.Value,
                                                                                         .IsSparklingFilterCheckBox.IsChecked.Value,
                                                                                         .PaymentMethodIDFilterComboBox.SelectedValue,
                                                                                         .ProducerIDFilterComboBox.SelectedValue,
                                                                                         .ProductCategoryIDFilterComboBox.SelectedValue,
                                                                                         .ProductID,
                                                                                         .ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                                         .ProductTagIDFilterComboBox.SelectedValue,
                                                                                         .ProductTypeIDFilterComboBox.SelectedValue,
                                                                                         .RegionIDFilterComboBox.SelectedValue,
                                                                                         .SaleByUIDFilterComboBox.SelectedValue,
                                                                                         .StockTypeIDFilterComboBox.SelectedValue,
                                                                                         .SupplierID,
                                                                                         .VarietyIDFilterComboBox.SelectedValue,
                                                                                         .FilterOrderStatusIDFilterComboBox.SelectedValue,
                                                                                         .FilterSaleLocationIDFilterComboBox.SelectedValue,
                                                                                         .IsAgencyFilterCheckBox.IsChecked.Value,
                                                                                         .IsVeganFilterCheckBox.IsChecked.Value,
                                                                                         .IsVegetarianFilterCheckBox.IsChecked.Value,
                                                                                         .IsVindiesFilterCheckBox.IsChecked.Value,
                                                                                         .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value,
                                                                                         .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value,
                                                                                         .IsCreditFilterCheckBox.IsChecked.Value,
                                                                                         .IsDeliveryFilterCheckBox.IsChecked.Value,
                                                                                         .IsNotDeliveryFilterCheckBox.IsChecked.Value,
                                                                                         .DeliveryMethodIDFilterComboBox.SelectedValue,
                                                                                         .MaxProductStrengthFilterTextBox.Value,
                                                                                         .MinProductStrengthFilterTextBox.Value,
                                                                                         .DispatchLocationIDFilterComboBox.SelectedValue,
                                                                                         .IsTilburyDispatchFilterCheckBox.IsChecked.Value)

      ' A failure stops the method before the email address grid or its permissions change.
      If Not SalesAnalysis_EmailAddressGrid_DATA.CacheItem.Success Then
        Throw New ScreenDataException(SalesAnalysis_EmailAddressGrid_DATA.CacheItem, False, False)
      End If

      .SalesAnalysis_EmailAddressGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Full
      Dim dataTable As DataTable = SalesAnalysis_EmailAddressGrid_DATA.CacheItem.Data

      ' State columns with the same defaults as the main grid: valid, not deleted, unchanged.
      dataTable.Columns.Add(New DataColumn(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dataTable.Columns.Add(New DataColumn(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dataTable.Columns.Add(New DataColumn(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

      ' Fetched rows start with no error; only rows from ErrorData carry error values.
      dataTable.Columns.Add(New DataColumn(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dataTable.Columns.Add(New DataColumn(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Held rows are merged only when ErrorData is set; otherwise the error button is hidden and
      ' the grid marked clean.
      If .SalesAnalysis_EmailAddressGrid.ErrorData IsNot Nothing Then
        Dim errorRows As New List(Of String)

        For Each row As DataRow In .SalesAnalysis_EmailAddressGrid.ErrorData.Rows
          ' OrderContactID, not a row ID, decides whether a held row matches a fetched one or is
          ' added as new.
          Dim iD As Integer? = row.Field(Of Integer?)(Fields.SalesAnalysis_EmailAddressGrid_Columns.OrderContactID.ColumnName)

          If iD.HasValue Then

            Dim matchingData As IEnumerable(Of DataRow) = (From dataRow As DataRow In dataTable.Rows
                                                           Where dataRow.Field(Of Integer?)(Fields.SalesAnalysis_EmailAddressGrid_Columns.OrderContactID.ColumnName) = iD)

            If matchingData.Any Then
              ' Copies every held value, error columns included, over the first fetched row with
              ' the same OrderContactID; column order must match because ItemArray is positional.
              dataTable.Rows(dataTable.Rows.IndexOf(matchingData.ElementAt(0))).ItemArray = row.ItemArray
            Else
              ' Held rows whose OrderContactID is no longer in the fetched data are collected for
              ' the message rather than shown.
              Dim errorText As String = row.Field(Of String)(Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Each line gives the OrderContactID and the error text from its first asterisk
              ' onward.
              errorRows.Add($"{Fields.SalesAnalysis_EmailAddressGrid_Columns.OrderContactID.ColumnName}: {iD}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")}")
            End If
          Else
            ' Held rows without an OrderContactID are added at the top as new rows, each insert
            ' going above the previous one.
            Dim newRow As DataRow = dataTable.NewRow

            newRow.ItemArray = row.ItemArray
            dataTable.Rows.InsertAt(newRow, 0)
          End If
        Next

        ' Shown only when at least one held row could not be matched.
        If errorRows.Count > 0 Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRows.ToArray)}", False)
        End If

        ' Visible (ReadOnly) when at least one held row reached the grid; Hidden when every held
        ' row was unmatched.
        If .SalesAnalysis_EmailAddressGrid.ErrorData.Rows.Count > errorRows.Count Then
          Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
        Else
          Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If

        ' Merged rows are pending changes, so the grid is marked dirty.
        .SalesAnalysis_EmailAddressGrid.IsDirty = True
      Else
        Fields.SalesAnalysis_EmailAddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        .SalesAnalysis_EmailAddressGrid.IsDirty = False
      End If
      ' Cleared so that the same held rows are not merged again on the next refresh.
      .SalesAnalysis_EmailAddressGrid.ErrorData = Nothing

      ' Rebinds first, then applies the permission types set earlier in this method.
      .SalesAnalysis_EmailAddressGrid.RefreshGrid(dataTable, Nothing)
      .SalesAnalysis_EmailAddressGrid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Fills every lookup list on the filter panel and, on the first run only, clears the filters and
  ''' sets defaults from either the system date or the spawn parameters; later runs reload the lists
  ''' but keep the user's selections.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' Events are suppressed while filters are cleared, lists are reloaded and values are set.
      ' Handlers reacting to each change would otherwise run against a half-built filter panel.
      ' Events are switched back on after the selector display values are set, or when a step fails.
      WFSV.IsSuppressEvents = True
      ' A failed lookup throws from inside this block, leaving later lists unloaded, while Finally
      ' still turns events back on.
      Try

      ' On the first run every filter is cleared before defaults are applied, so a filter with no
      ' default below starts empty.
      If Not _cfg.IsInitialised Then
        .DateFromFilterDatePicker.Value = Nothing
        .DateToFilterDatePicker.Value = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        .ClientID = Nothing
        .ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
        .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
        .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
        .IsTilburyDispatchFilterCheckBox.IsChecked = False
        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
        .DeliveryMethodIDFilterComboBox.SelectedValue = Nothing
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
        .ProductTagIDFilterComboBox.SelectedValue = Nothing
        .RegionIDFilterComboBox.SelectedValue = Nothing
        .ProducerIDFilterComboBox.SelectedValue = Nothing
        .SupplierID = Nothing
        .IsAgencyFilterCheckBox.IsChecked = False
        .IsVindiesFilterCheckBox.IsChecked = False
        .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        .StockTypeIDFilterComboBox.SelectedValue = Nothing
        .VarietyIDFilterComboBox.SelectedValue = Nothing
        .ColourIDFilterComboBox.SelectedValue = Nothing
        .MinProductStrengthFilterTextBox.Value = Nothing
        .MaxProductStrengthFilterTextBox.Value = Nothing
        .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
        .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
        .SaleByUIDFilterComboBox.SelectedValue = Nothing
        .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
        .IsNotDeliveryFilterCheckBox.IsChecked = False
        .IsDeliveryFilterCheckBox.IsChecked = False
        .IsCreditFilterCheckBox.IsChecked = False
      End If

      ' When the screen is not opened from another screen, both dates default to RENNONOR.SysDate,
      ' giving a range of that single day. When it is opened from another screen, both dates come
      ' from the spawn parameters as passed.
      If Not _cfg.IsInitialised Then
        ' Both dates are set from the same source, so without spawn parameters the range is a
        ' single day, for example from and to both equal to the system date.
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .DateFromFilterDatePicker.Value = RENNONOR.SysDate
        End If
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then

          .DateToFilterDatePicker.Value = RENNONOR.SysDate
        End If
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
        End If
      End If

      ' Only the ID is set here; the selector showing the client's name is filled by
      ' ClientIDFilterSelector_SetDisplayValue near the end of this method.
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          .ClientID = _cfg.SpawnParameters.ClientID
        End If
      End If

      ' Each lookup follows the same steps: fetch the list, throw if it failed, then bind the
      ' combo with the list's ID field as value and name field as text.
      FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = RENNONOR.DataLayer.ClientPriceGroup.Get(Nothing, Nothing)

      If Not FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM, False, False)
      End If

      .ClientPriceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)

      FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = RENNONOR.DataLayer.Location_CompositeList.Get()

      If Not FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM, False, False)
      End If

      ' The list is rebound on every call, while the default below is applied only on a first run
      ' that was not spawned.
      .FilterSaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONNAME)
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' The -1 default is set only after the list is bound, so the combo can resolve it
          ' against the loaded items; spawned screens keep the Nothing set by the clearing block.
          .FilterSaleLocationIDFilterComboBox.SelectedValue = -1
        End If
      End If

      ' The boolean arguments are passed to the data layer as given and select which locations
      ' appear in the dispatch list.
      FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, True, False, True, False, False)

      If Not FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM, False, False)
      End If

      .DispatchLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsTilburyDispatchFilterCheckBox.IsChecked = False
        End If
      End If

      ' Client types are loaded with no restricting argument.
      FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(Nothing)

      If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM, False, False)
      End If

      .ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

      ' Delivery methods load into their combo the same way; no default value is set for this
      ' combo.
      FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM = RENNONOR.DataLayer.DeliveryMethod_List.Get(False)

      If Not FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM, False, False)
      End If

      .DeliveryMethodIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DeliveryMethod_List.Fields.DELIVERYMETHODID, QUAVIRA.Common.DAL.Silos.DeliveryMethod_List.Fields.DELIVERYMETHODNAME)

      ' The product type list must be bound before the category check further down, which reads
      ' the product type selection.
      FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)

      If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
      End If

      .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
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

      ' Tags, regions and producers are bound without setting a default value.
      FILTER_PANEL_DATA.ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get()

      If Not FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTagID_CACHEITEM, False, False)
      End If

      .ProductTagIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTagID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME)

      FILTER_PANEL_DATA.RegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)

      If Not FILTER_PANEL_DATA.RegionID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.RegionID_CACHEITEM, False, False)
      End If

      .RegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)

      FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)

      If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
      End If

      .ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERID, QUAVIRA.Common.DAL.Silos.Producer_List.Fields.PRODUCERNAME)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsAgencyFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsVindiesFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        End If
      End If

      ' Stock types are loaded with the given flag combination; the list bound here is all that
      ' the combo offers.
      FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(True, False, False, Nothing, True, False)

      If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False)
      End If

      .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPEID, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)

      FILTER_PANEL_DATA.VarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)

      If Not FILTER_PANEL_DATA.VarietyID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.VarietyID_CACHEITEM, False, False)
      End If

      .VarietyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.VarietyID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)

      FILTER_PANEL_DATA.ColourID_CACHEITEM = RENNONOR.DataLayer.Colour.Get()

      If Not FILTER_PANEL_DATA.ColourID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ColourID_CACHEITEM, False, False)
      End If

      .ColourIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ColourID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)

      ' Order statuses must be loaded before the default value below is set on the combo.
      FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = RENNONOR.DataLayer.SalesOrderStatus.Get()

      If Not FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM, False, False)
      End If

      .FilterOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SalesOrderStatus.Fields.ORDERSTATUSID, QUAVIRA.Common.DAL.Silos.SalesOrderStatus.Fields.ORDERSTATUSNAME)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' The -2 default applies only on a first run that was not spawned; spawned screens leave
          ' the status empty.
          .FilterOrderStatusIDFilterComboBox.SelectedValue = -2
        End If
      End If

      ' Account managers and sellers come from the same user list, differing only in the first
      ' argument passed.
      FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)

      If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False)
      End If

      .AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

      FILTER_PANEL_DATA.SaleByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)

      If Not FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.SaleByUID_CACHEITEM, False, False)
      End If

      .SaleByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

      ' Payment methods are bound here and take no default value.
      FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = RENNONOR.DataLayer.PaymentMethod.Get(False, False, False)

      If Not FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM, False, False)
      End If

      .PaymentMethodIDFilterComboBox.Initialize(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODID, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' A first run that was not spawned starts with the not-delivery filter ticked; a spawned
          ' screen keeps the unticked value set by the clearing block, so the two paths give
          ' different grid results for the same dates.
          .IsNotDeliveryFilterCheckBox.IsChecked = True
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsDeliveryFilterCheckBox.IsChecked = False
        End If
      End If
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsCreditFilterCheckBox.IsChecked = False
        End If
      End If

      ' Categories depend on the product type: with a type selected, only that type's categories
      ' are loaded and the combo becomes editable; with none, the category is cleared and made
      ' read-only.
      If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)

        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
        End If

        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full
      Else
        ' Clearing the category here also makes the subcategory check below take its else branch,
        ' so removing the type clears both dependent filters in one pass.
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
      End If

      ' Runs after the category step on purpose, since it reads the category value that step may
      ' have just cleared.
      If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)

        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
        End If

        ' Subcategories are limited to the selected category and the combo is made editable.
        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full
      Else
        ' With no category, the subcategory is cleared and locked, so a stale subcategory from
        ' another category cannot remain selected.
        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
      End If

      ' Runs after the IDs are set, so a client passed in by the spawn parameters shows its name
      ' in the selector.
      ClientIDFilterSelector_SetDisplayValue()
      ProductIDFilterSelector_SetDisplayValue()
      SupplierIDFilterSelector_SetDisplayValue()

      Finally
      ' Events come back on even when a lookup above threw, so the panel does not stay silenced
      ' after an error.
      WFSV.IsSuppressEvents = False
      End Try

      ' Runs after events are re-enabled; the filter button is shown only while the current values
      ' pass Filters_IsValid on the configuration's DataBinder, and hidden otherwise.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If
    End With
  End Sub


  ''' <summary>
  ''' Returns True only when both dates are set and every date and strength value lies within its
  ''' own control's MinValue and MaxValue; the first failing check returns False.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      ' Both dates are required; for example, a from-date with an empty to-date returns False and
      ' hides the filter button.
      If Not .DateFromFilterDatePicker.Value.HasValue Then
        Return False
      End If

      If Not .DateToFilterDatePicker.Value.HasValue Then
        Return False
      End If

      ' Each date is checked only against its own picker's bounds, not against the other date.
      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
        Return False
      End If

      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
        Return False
      End If

      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
        Return False
      End If

      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
        Return False
      End If

      ' Strength values are optional: an empty box passes, and a filled one must lie within that
      ' box's own range.
      If Not .MinProductStrengthFilterTextBox.Value Is Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
        Return False
      End If

      If Not .MinProductStrengthFilterTextBox.Value Is Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
        Return False
      End If

      ' The maximum strength box is checked against its own bounds only, independently of the
      ' minimum box.
      If Not .MaxProductStrengthFilterTextBox.Value Is Nothing AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
        Return False
      End If

      If Not .MaxProductStrengthFilterTextBox.Value Is Nothing AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
        Return False
      End If

      ' Reached only when no check above failed.
      Return True
    End With
  End Function

  ''' <summary>
  ''' Sets the client selector's text from the ClientID held in the fields: the client's name when a
  ''' search by that ID finds a row, otherwise Nothing.
  ''' </summary>
  Public Sub ClientIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ClientID IsNot Nothing Then
        ' Searches by ID alone, with every other criterion left empty or False.
        Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
        ' A failed search throws, so the selector keeps its previous text.
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dataTable As DataTable = searchResult.Data

        ' An ID that no longer matches any client clears the selector instead of throwing.
        If GeneralHelpers.IsNotEmpty(dataTable) Then
          ' Only the first row's name is used when the search returns more than one.
          .ClientIDFilterSelector.Value = dataTable.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      Else
        ' Without a ClientID the selector is emptied, so it never shows a name for a cleared
        ' filter.
        .ClientIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Sets the product selector's text from the ProductID in the same way: the product's full name
  ''' when a row is found, otherwise Nothing.
  ''' </summary>
  Public Sub ProductIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ProductID IsNot Nothing Then
        ' Searches by the ProductID argument alone; all other search criteria are passed as
        ' Nothing or False.
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dataTable As DataTable = searchResult.Data

        ' An empty result clears the selector; otherwise the first row's full name is shown.
        If GeneralHelpers.IsNotEmpty(dataTable) Then
          .ProductIDFilterSelector.Value = dataTable.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
        Else
          .ProductIDFilterSelector.Value = Nothing
        End If
      Else
        .ProductIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Sets the supplier selector's text from the SupplierID: the supplier's name from the first row
  ''' found, or Nothing when there is no ID or no match.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .SupplierID IsNot Nothing Then
        Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
        ' A failed search throws before the selector is changed.
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dataTable As DataTable = searchResult.Data

        If GeneralHelpers.IsNotEmpty(dataTable) Then
          .SupplierIDFilterSelector.Value = dataTable.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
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
