' Loads and binds data for a purchase order list screen: it fills the filter panel's lookup combos
' and default filter values, queries purchase orders with the current filters, and binds the
' result to the grid. Every method works through the Configuration given to the constructor, whose
' Fields hold the filter controls, the ID-backed filters and the grid. RefreshMainFilters runs
' with events suppressed, clears the filters while the configuration is not yet initialised, then
' seeds them from spawn parameters or date defaults, and finally enables the filter button only if
' Filters_IsValid passes. Refresh_Grid reads those filter values, adds processing columns and
' re-applies any pending error rows before rebinding. Data-layer failures are raised as
' ScreenDataException.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DBIL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Core
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Selectors
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Extensions.Enums
Imports CloudStreet.WinForms.Helpers
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder.List

  ''' <summary>
  ''' Keeps no grid data of its own; each method reads and writes the controls reached through
  ''' _cfg.Fields, so those fields must exist before any refresh is called.
  ''' </summary>
  Public Class DataBinder

#Region " Variable / Enum Declarations "
    ''' <summary>
    ''' Shared screen configuration supplying the fields, spawn parameters, the initialised flag and
    ''' the DataBinder used for filter validation; set once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' A plain flag with no side effects in its setter; it is separate from
    ''' _cfg.Fields.Grid.IsDirty, which is the flag Refresh_Grid sets.
    ''' </summary>
    Public Property IsDirty() As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property
#End Region

#Region " Constructor "
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub
#End Region

#Region " Refresh Procedures "

    ''' <summary>
    ''' Fetches the list for the current filters, merges in error rows still held by the grid, sets
    ''' the error button's visibility and dirty state, then rebinds the grid and reapplies
    ''' permissions.
    ''' </summary>
    Public Sub Refresh_Grid()

      With _cfg.Fields
        ' Arguments are positional and must follow the data layer's parameter order; SupplierID
        ' and RelatedPurchaseOrderLineID come from ID fields, not controls, because their
        ' selectors only show display text.
        Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_List.Get(.DeliveryFromDateFilterDatePicker.Value,
                                                                    .DeliveryToDateFilterDatePicker.Value,
                                                                    .OrderFromDateFilterDatePicker.Value,
                                                                    .OrderToDateFilterDatePicker.Value,
                                                                    .CurrencyIDFilterComboBox.SelectedValue,
                                                                    .DeliveryLocationIDFilterComboBox.SelectedValue,
                                                                    .PurchaseByUIDFilterComboBox.SelectedValue,
                                                                    .PurchaseOrderNoFilterTextBox.Value,
                                                                    .SupplierID,
                                                                    .FilterOrderStatusIDFilterComboBox.SelectedValue,
                                                                    .RelatedSalesOrderNoFilterTextBox.Value,
                                                                    .RelatedPurchaseOrderNoFilterTextBox.Value,
                                                                    .RelatedPurchaseOrderLineID,
                                                                    .FilterStockTypeIDFilterComboBox.SelectedValue,
                                                                    .IsDeliveryCheckInFilterCheckBox.IsChecked)

        ' A failed fetch throws before the grid is rebound, so the grid keeps showing its previous
        ' rows.
        If Not Grid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

        Dim gridData As DataTable = Grid_DATA.CacheItem.Data
        With gridData

#Region " Add Fields Required For Processing / Validation "

          ' These five columns are not part of the query result and are added to each fresh table,
          ' with defaults that make fetched rows valid, not deleted, unchanged and error-free.
          ' They must exist before merging, because the ItemArray copies below need the error rows
          ' and this table to share one column layout.
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = True})

          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})

          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})

          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName,
                                      GetType(Boolean)) With {.DefaultValue = False})

          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName,
                                      GetType(String)) With {.DefaultValue = ""})

#End Region

#Region " Perform Validation / Process "

          ' ErrorData holds rows carried over by the grid from an earlier step; when it is Nothing
          ' the fetched data is shown as is.
          If _cfg.Fields.Grid.ErrorData IsNot Nothing Then

            ' Collects one message entry for each error row whose purchase order no longer appears
            ' in the refreshed data.
            Dim _RowsAffected As New List(Of String)

            For Each rowErr As DataRow In _cfg.Fields.Grid.ErrorData.Rows

              ' An error row without a PurchaseOrderID can't be matched to a fetched row, so it
              ' goes to the Else branch and is inserted as a new row.
              Dim _PurchaseOrderID As Integer? = rowErr.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)

              If _PurchaseOrderID.HasValue Then

                ' Comparing Integer? values with = yields Nothing when a grid row's ID is null,
                ' and Where treats that as False, so only rows with an equal non-null ID match.
                Dim _rowGrid = (From row As DataRow In .Rows.Cast(Of Object)
                                Where row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName) = _PurchaseOrderID
                                Select row)

                If _rowGrid.Any Then

                  ' Only the first matching row is used.
                  Dim _rowIndex As Integer = .Rows.IndexOf(_rowGrid(0))

                  ' Overwrites every fetched value of that row, including the processing columns,
                  ' with the values held in the error row.
                  .Rows.Item(_rowIndex).ItemArray = rowErr.ItemArray

                Else

                  ' The error text is needed only when the row can't be placed, to tell the user
                  ' which error was dropped.
                  Dim _errMessage As String = rowErr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Keeps the text from the first "*" onwards; for example "row 3 *Qty too high"
                  ' becomes "*Qty too high".
                  _errMessage = _errMessage.Substring(_errMessage.IndexOf("*"))

                  ' For ID 42 an entry is the PurchaseOrderID column name, ": 42", a line break,
                  ' then the trimmed message and another line break.
                  _RowsAffected.Add(String.Format("{0}: {1}{2}{3}",
                                                  Fields.Grid_Columns.PurchaseOrderID.ColumnName,
                                                  _PurchaseOrderID,
                                                  vbNewLine,
                                                  If(_errMessage & vbNewLine, "")))

                End If

              Else

                Dim _rowNew = .NewRow

                _rowNew.ItemArray = rowErr.ItemArray

                ' Each unmatched row goes to index 0, so when several are inserted, later rows in
                ' ErrorData end up above earlier ones.
                .Rows.InsertAt(_rowNew, 0)

              End If

            Next

            ' One summary message is shown after all rows are processed, rather than one message
            ' per lost row.
            If _RowsAffected.Count > 0 Then

              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                    vbNewLine & vbNewLine,
                                                    vbNewLine & vbNewLine, String.Join(vbNewLine, _RowsAffected.ToArray)))

            End If

            ' The error button is shown when at least one error row reached the grid. Example: 3
            ' error rows with 1 lost gives 3 > 1, so View; 2 error rows both lost gives 2 > 2
            ' false, so NoAccess. Rows without an ID always count as placed.
            If _cfg.Fields.Grid.ErrorData.Rows.Count > _RowsAffected.Count Then

              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View

            Else

              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            End If

            ' The grid is flagged dirty whenever error data was re-applied, even if none of it
            ' could be placed.
            _cfg.Fields.Grid.IsDirty = True

          Else

            ' Without error data the error button is hidden and the grid is treated as matching
            ' the fetched data.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            _cfg.Fields.Grid.IsDirty = False

          End If

          ' Clearing ErrorData means the next refresh shows fetched data only and does not apply
          ' the same errors again.
          _cfg.Fields.Grid.ErrorData = Nothing

#End Region

          ' Binding happens only after all merging, so the grid receives the final table with
          ' restored and inserted rows.
          _cfg.Fields.Grid.RefreshGrid(gridData)

          ' Applied after rebinding so the Edit runtime permission and the error button's design
          ' permission set above take effect together.
          _cfg.Fields.Grid.ControlPermissions.ApplyPermissionType()

        End With

      End With

    End Sub

    ''' <summary>
    ''' Rebuilds the filter panel: resets filters on the first pass, reloads combo sources on every
    ''' call, applies defaults or spawn values on the first pass, and refreshes selector display
    ''' text.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _cfg.Fields

        ' Changes made in code here would otherwise fire filter event handlers; the Finally block
        ' turns suppression off again even when a lookup throws.
        WFSV.IsSuppressEvents = True
        Try

        ' Runs only before initialisation, so after that the user's filter choices survive later
        ' calls and only combo sources and selector text are reloaded.
        If Not _cfg.IsInitialised Then

          .PurchaseOrderNoFilterTextBox.Value = Nothing
          .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
          .SupplierID = Nothing
          .CurrencyIDFilterComboBox.SelectedValue = Nothing
          .PurchaseByUIDFilterComboBox.SelectedValue = Nothing
          .FilterStockTypeIDFilterComboBox.SelectedValue = Nothing
          .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
          .IsDeliveryCheckInFilterCheckBox.IsChecked = False
          .RelatedPurchaseOrderNoFilterTextBox.Value = Nothing
          .RelatedPurchaseOrderLineID = Nothing
          .RelatedSalesOrderNoFilterTextBox.Value = Nothing
          .OrderFromDateFilterDatePicker.Value = Nothing
          .OrderToDateFilterDatePicker.Value = Nothing
          .DeliveryFromDateFilterDatePicker.Value = Nothing
          .DeliveryToDateFilterDatePicker.Value = Nothing

        End If

#Region " Cache Combo Items "

        ' Delivery Location Filter
        FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)

        ' Each lookup follows the same fetch, Success check, Initialize pattern; the first failure
        ' throws and leaves the remaining combos unloaded.
        If Not FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM)
        End If

        ' Initialize binds the lookup table using the first named column as the value and the
        ' second as the display text.
        .DeliveryLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM.Data,
                                                     QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID,
                                                     QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

        ' Currency Filter
        FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing)

        If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)
        End If

        .CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data,
                                             QUAVIRA.Common.DAL.Silos.Currency.Fields.CURRENCYID,
                                             QUAVIRA.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

        ' Purchase By Filter
        FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)

        If Not FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM)
        End If

        .PurchaseByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM.Data,
                                                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                                                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        ' Stock Type Filter
        FILTER_PANEL_DATA.FilterStockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, True,
                                                              Nothing, False, False)

        If Not FILTER_PANEL_DATA.FilterStockTypeID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.FilterStockTypeID_CACHEITEM)
        End If

        .FilterStockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterStockTypeID_CACHEITEM.Data,
                                              QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPEID,
                                              QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)

        ' Filter Order Status
        FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = RENNONOR.DataLayer.PurchaseOrderStatus.Get(False)

        If Not FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM)
        End If

        .FilterOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Data,
                                              QUAVIRA.Common.DAL.Silos.PurchaseOrderStatus.Fields.ORDERSTATUSID,
                                              QUAVIRA.Common.DAL.Silos.PurchaseOrderStatus.Fields.ORDERSTATUSNAME)

#End Region

#Region " Default Filter Selections "

        ' Defaults are applied after the combo sources are loaded; without a spawn value the
        ' status filter is set to -1.
        If Not _cfg.IsInitialised Then

          If Not _cfg.SpawnParameters.HasSpawnCallValue Then

            .FilterOrderStatusIDFilterComboBox.SelectedValue = -1

          End If

        End If

#End Region

#Region " Default Spawn Values "

        ' The reset above already cleared this check box to False, so this repeats the same value
        ' for the non-spawned case.
        If Not _cfg.IsInitialised Then

          If Not _cfg.SpawnParameters.HasSpawnCallValue Then

            '   False means all purchase order, this is the default option.
            .IsDeliveryCheckInFilterCheckBox.IsChecked = False

          End If

        End If

        ' Spawn Values
        If Not _cfg.IsInitialised Then

          ' Only a spawned screen fills the related purchase order number and line ID; otherwise
          ' they stay as cleared by the reset.
          If _cfg.SpawnParameters.HasSpawnCallValue Then

            ' Spawn Values
            .RelatedPurchaseOrderNoFilterTextBox.Value = _cfg.SpawnParameters.RelatedPurchaseOrderNo

          End If

        End If

        ' Spawn Values
        If Not _cfg.IsInitialised Then

          If _cfg.SpawnParameters.HasSpawnCallValue Then

            ' Spawn Values
            .RelatedPurchaseOrderLineID = _cfg.SpawnParameters.RelatedPurchaseOrderLineID

          End If

        End If

        If Not _cfg.IsInitialised Then

          If Not _cfg.SpawnParameters.HasSpawnCallValue Then

            ' The null-conditional leaves the From date as Nothing when SysDate is Nothing;
            ' otherwise, together with the To date below, it gives a seven-day window ending at
            ' SysDate.
            .OrderFromDateFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-7)

          End If

          If _cfg.SpawnParameters.HasSpawnCallValue Then

            ' A spawned screen takes both order dates as given by the spawn parameters, replacing
            ' the seven-day default.
            .OrderFromDateFilterDatePicker.Value = _cfg.SpawnParameters.OrderFromDate

          End If

        End If

        If Not _cfg.IsInitialised Then

          If Not _cfg.SpawnParameters.HasSpawnCallValue Then

            .OrderToDateFilterDatePicker.Value = RENNONOR.SysDate

          End If

          If _cfg.SpawnParameters.HasSpawnCallValue Then

            .OrderToDateFilterDatePicker.Value = _cfg.SpawnParameters.OrderToDate

          End If

        End If

#End Region

        ' Selector text is resolved after the IDs are final (cleared, spawned or kept), so the
        ' displayed names match the IDs; both calls may query the data layer and throw.
        SupplierIDFilterSelector_SetDisplayValue()

        RelatedPurchaseOrderLineIDFilterSelector_SetDisplayValue()

        Finally
        WFSV.IsSuppressEvents = False
        End Try

        ' Checked after events are re-enabled and after every default is set, so the button state
        ' reflects the final filter values.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
        End If

      End With

    End Sub

    ''' <summary>
    ''' Returns False at the first of fourteen bound checks that fails and True otherwise. A filter
    ''' left as Nothing passes, and each value is checked only against its own control's MinValue
    ''' and MaxValue; for example, a purchase order number below its MinValue returns False whatever
    ''' the dates are.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      With _cfg.Fields

        If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
           .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then

          Return False

        ElseIf .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
               .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then

          Return False

        ElseIf .RelatedPurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
               .RelatedPurchaseOrderNoFilterTextBox.Value < .RelatedPurchaseOrderNoFilterTextBox.MinValue Then

          Return False

        ElseIf .RelatedPurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
               .RelatedPurchaseOrderNoFilterTextBox.Value > .RelatedPurchaseOrderNoFilterTextBox.MaxValue Then

          Return False

        ElseIf .RelatedSalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
               .RelatedSalesOrderNoFilterTextBox.Value < .RelatedSalesOrderNoFilterTextBox.MinValue Then

          Return False

        ElseIf .RelatedSalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
               .RelatedSalesOrderNoFilterTextBox.Value > .RelatedSalesOrderNoFilterTextBox.MaxValue Then

          Return False

        ElseIf .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso
               .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then

          Return False

        ElseIf .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso
               .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then

          Return False

        ElseIf .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso
               .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then

          Return False

        ElseIf .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso
               .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then

          Return False

        ElseIf .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso
               .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then

          Return False

        ElseIf .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso
               .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then

          Return False

        ElseIf .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso
               .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then

          Return False

        ElseIf .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso
               .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then

          Return False

        Else

          Return True

        End If

      End With

    End Function

    ''' <summary>
    ''' Turns SupplierID into the supplier name shown in the selector, since the selector displays
    ''' text while the filter stores the ID.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_SetDisplayValue()

      With _cfg.Fields

        If .SupplierID.HasValue Then

          ' Searches by ID only; a failed search throws instead of leaving stale text.
          Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim _data As DataTable = searchResult.Data

          If GeneralHelpers.IsNotEmpty(_data) Then

            ' Only the first returned row's name is used.
            .SupplierIDFilterSelector.Value = _data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString

          Else

            ' An ID with no matching supplier clears the displayed text but leaves SupplierID set,
            ' so the grid query still filters on it.
            .SupplierIDFilterSelector.Value = Nothing

          End If


        Else

          ' With no supplier selected the selector is cleared to match.
          .SupplierIDFilterSelector.Value = Nothing

        End If

      End With

    End Sub

    ''' <summary>
    ''' Turns RelatedPurchaseOrderLineID into the line's display text in the selector, following the
    ''' same pattern as the supplier selector.
    ''' </summary>
    Public Sub RelatedPurchaseOrderLineIDFilterSelector_SetDisplayValue()

      With _cfg.Fields

        If .RelatedPurchaseOrderLineID.HasValue Then

          ' Only the line ID is passed; a failed search throws.
          Dim searchResult = RENNONOR.DataLayer.PurchaseOrderLine_Search.Get(Nothing, Nothing, .RelatedPurchaseOrderLineID, Nothing)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim _data As DataTable = searchResult.Data

          If GeneralHelpers.IsNotEmpty(_data) Then

            ' The first row's line text is shown.
            .RelatedPurchaseOrderLineIDFilterSelector.Value = _data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_Search.Fields.PURCHASEORDERLINENOTEXT).ToString

          Else

            ' No match clears the text while RelatedPurchaseOrderLineID keeps its value and still
            ' reaches the grid query.
            .RelatedPurchaseOrderLineIDFilterSelector.Value = Nothing

          End If


        Else

          ' With no line ID the selector is cleared to match.
          .RelatedPurchaseOrderLineIDFilterSelector.Value = Nothing

        End If

      End With

    End Sub

#End Region

  End Class

End Namespace
