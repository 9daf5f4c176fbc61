' Loads and binds the data for a sales-order list screen: the filter panel's lookup lists and
' starting values, the grid rows that match the current filters, and the name shown in the client
' filter. RefreshMainFilters fills every lookup combo box and, only before the screen is
' initialised, clears the filters and applies defaults taken from either the spawn parameters or
' the current user and system date. It then enables the filter button only when Filters_IsValid
' passes. Refresh_Grid passes every filter value to one data-layer query, adds bookkeeping
' columns, and merges in any error rows kept on the grid before rebinding. State is shared through
' the configuration's Fields, the Grid_DATA and FILTER_PANEL_DATA cache holders, and
' WFSV.IsSuppressEvents, and any failed fetch throws ScreenDataException.
Option Explicit On
Option Infer On

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Screens.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Attributes
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_List
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.List
    Public Class DataBinder
        ''' <summary>
        ''' Holds the screen configuration for the binder's lifetime; every method reaches controls,
        ''' IsInitialised, SpawnParameters and DataBinder through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Rebuilds the grid from the current filter values, then re-applies any rows held in
        ''' Grid.ErrorData so their pending values and errors stay visible after the reload.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' Arguments are positional, so their order must match the parameter order of
                ' SalesOrder_List.Get. The check boxes' IsChecked.Value needs each box to hold
                ' True or False, which RefreshMainFilters sets on first load.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.SalesOrder_List.Get(
                    .DispatchFromDateFilterDatePicker.Value,
                    .DispatchToDateFilterDatePicker.Value,
                    .OrderFromDateFilterDatePicker.Value,
                    .OrderToDateFilterDatePicker.Value,
                    .AccountManagerUIDFilterComboBox.SelectedValue,
                    .ClientID,
                    .ClientTypeIDFilterComboBox.SelectedValue,
                    .IsNotFullyDispatchedFilterCheckBox.IsChecked.Value,
                    .IsUnpaidFilterCheckBox.IsChecked.Value,
                    .PaymentMethodIDFilterComboBox.SelectedValue,
                    .SaleByUIDFilterComboBox.SelectedValue,
                    .SalesOrderNoFilterTextBox.Value,
                    .StockTypeIDFilterComboBox.SelectedValue,
                    .FilterOrderStatusIDFilterComboBox.SelectedValue,
                    .FilterSaleLocationIDFilterComboBox.SelectedValue,
                    .IsTilburyDispatchFilterCheckBox.IsChecked.Value,
                    .WooCommerceNoFilterTextBox.Value,
                    .ClientPORefFilterTextBox.Value)
                ' A failed fetch throws before the grid is touched, so the grid keeps showing its
                ' previous rows.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                ' The runtime permission set here takes effect only through ApplyPermissionType,
                ' after the grid has been rebound.
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                Dim gridTbl As DataTable = Grid_DATA.CacheItem.Data
                ' The five bookkeeping columns are not in the query result. Adding them with
                ' defaults fills every fetched row with valid True, deleted, changed and error
                ' False, and empty error text. ItemArray copies below are positional, so error
                ' rows must share this exact column order.
                gridTbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridTbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Error rows are matched to fetched rows by SalesOrderID. A row with no ID is
                ' prepended, a matched row is overwritten, and a row whose ID is no longer fetched
                ' is reported to the user.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim rowsNotHandled As New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        Dim key As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName)
                        If key.HasValue Then
                            ' This is a linear scan of the fresh table for each error row.
                            Dim gridRow As DataRow = (From rwVar As DataRow In gridTbl.Rows Where rwVar.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName) = key).FirstOrDefault
                            If gridRow Is Nothing Then
                                Dim rowkeyStr As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The shown error text starts at the first "*"; for example "x*Qty
                                ' invalid" gives "*Qty invalid".
                                Dim rowErrTxt As String = rowkeyStr.Substring(rowkeyStr.IndexOf("*"))
                                ' Each entry holds the SalesOrderID column name, a colon and the
                                ' key, then the error text on its own line.
                                rowsNotHandled.Add($"{Fields.Grid_Columns.SalesOrderID.ColumnName}: {key}{vbCrLf}{If(rowErrTxt & vbCrLf, "")}")
                            Else
                                Dim index As Integer = gridTbl.Rows.IndexOf(gridRow)
                                ' The error row's values replace the freshly fetched ones, so the
                                ' user's pending values and error flags win over the database
                                ' values.
                                gridTbl.Rows(index).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = gridTbl.NewRow
                            newRow.ItemArray = errorRow.ItemArray
                            ' Each keyless row goes to position 0, so several such rows end up in
                            ' reverse of their ErrorData order.
                            gridTbl.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If rowsNotHandled.Count > 0 Then
                        ' All unmatched rows are reported together in one message after the loop,
                        ' not once per row.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsNotHandled.ToArray)}", False)
                    End If

                    ' If at least one error row reached the grid, the error button column is
                    ' ModifyDisable. If every error row was unmatched, it is Disabled. For
                    ' example, 3 error rows with 1 unmatched give ModifyDisable, and 3 with 3
                    ' unmatched give Disabled.
                    If .Grid.ErrorData.Rows.Count > rowsNotHandled.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ModifyDisable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Merged rows carry values not yet saved, so the grid is marked dirty. A
                    ' reload without error data leaves it clean.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    .Grid.IsDirty = False
                End If
                ' Clearing ErrorData stops the next refresh from merging the same error rows
                ' again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(gridTbl, Nothing)
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Reloads every filter lookup list on each call, but resets and defaults the filter values
        ''' only before the screen is initialised. On later calls the user's selections are kept.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events stay suppressed while values are set, so change handlers do not fire for
                ' each assignment. The Finally block lifts suppression even when a lookup throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On first load every filter is cleared, so the defaults below start from blank
                ' values.
                If Not _cfg.IsInitialised Then
                    .SalesOrderNoFilterTextBox.Value = Nothing
                    .WooCommerceNoFilterTextBox.Value = Nothing
                    .ClientPORefFilterTextBox.Value = Nothing
                    .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
                    .ClientID = Nothing
                    .OrderFromDateFilterDatePicker.Value = Nothing
                    .OrderToDateFilterDatePicker.Value = Nothing
                    .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                    .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                    .SaleByUIDFilterComboBox.SelectedValue = Nothing
                    .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
                    .StockTypeIDFilterComboBox.SelectedValue = Nothing
                    .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                    .DispatchFromDateFilterDatePicker.Value = Nothing
                    .DispatchToDateFilterDatePicker.Value = Nothing
                    .IsTilburyDispatchFilterCheckBox.IsChecked = False
                    .IsUnpaidFilterCheckBox.IsChecked = False
                    .IsNotFullyDispatchedFilterCheckBox.IsChecked = False
                End If

                ' Each lookup follows the same steps: fetch into its FILTER_PANEL_DATA cache item,
                ' throw on failure, then Initialize the combo with its value and display fields.
                ' Each list is initialised before any default SelectedValue is assigned to it.
                FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = RENNONOR.DataLayer.Location_CompositeList.Get()
                If Not FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM, False, False)
                .FilterSaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_CompositeList.Fields.LOCATIONNAME)

                ' On a fresh, non-spawned open, the default sale location is the CURRENTLOCATIONID
                ' of the first row returned for the current user. If no row comes back, the ?.
                ' chain leaves the selection at Nothing.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .FilterSaleLocationIDFilterComboBox.SelectedValue = RENNONOR.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False).Data.Rows.Cast(Of DataRow)().FirstOrDefault()?.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
                ' When opened with spawn values, the client and order dates come from the spawn
                ' parameters. Otherwise no client is set and both order dates start at
                ' RENNONOR.SysDate.
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ClientID = _cfg.SpawnParameters.ClientID
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .OrderFromDateFilterDatePicker.Value = RENNONOR.SysDate
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .OrderFromDateFilterDatePicker.Value = _cfg.SpawnParameters.OrderFromDate
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .OrderToDateFilterDatePicker.Value = RENNONOR.SysDate
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .OrderToDateFilterDatePicker.Value = _cfg.SpawnParameters.OrderToDate

                ' The client-type list is fetched with a Nothing argument.
                FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(Nothing)
                If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM, False, False)
                .ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

                ' The account-manager and sale-by lists come from the same DBUser_SimpleList
                ' source and differ only in the first argument, True here and False below.
                FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
                If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False)
                .AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                FILTER_PANEL_DATA.SaleByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)
                If Not FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SaleByUID_CACHEITEM, False, False)
                .SaleByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = RENNONOR.DataLayer.SalesOrderStatus.Get()
                If Not FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM, False, False)
                .FilterOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SalesOrderStatus.Fields.ORDERSTATUSID, QUAVIRA.Common.DAL.Silos.SalesOrderStatus.Fields.ORDERSTATUSNAME)
                ' The status filter defaults to -1 only on a fresh, non-spawned open. A spawned
                ' open leaves it at the Nothing set in the reset.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .FilterOrderStatusIDFilterComboBox.SelectedValue = -1

                FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(True, False, False, Nothing, True, False)
                If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False)
                .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPEID, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)

                FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = RENNONOR.DataLayer.PaymentMethod.Get(False, False, False)
                If Not FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM, False, False)
                .PaymentMethodIDFilterComboBox.Initialize(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODID, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)

                ' These repeat the reset's False for non-spawned opens, so on first load all three
                ' check boxes start unchecked either way.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsTilburyDispatchFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsUnpaidFilterCheckBox.IsChecked = False
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotFullyDispatchedFilterCheckBox.IsChecked = False

                ' Runs after the defaults, so the selector shows the name for a ClientID that may
                ' have just come from the spawn parameters.
                ClientIDFilterSelector_SetDisplayValue()

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' This check runs after events are restored and is made through _cfg.DataBinder.
                ' The filter button is usable only while every range check passes.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Checks the two number boxes and the four date pickers against their own MinValue and
        ''' MaxValue. An empty value passes, and the bounds are inclusive: with MinValue 1, a value
        ''' of 1 passes and 0 fails. Combos, check boxes and the client PO reference are not
        ''' checked. The first failing test returns False.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                    Return False
                ElseIf .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                    Return False
                ElseIf .WooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .WooCommerceNoFilterTextBox.Value < .WooCommerceNoFilterTextBox.MinValue Then
                    Return False
                ElseIf .WooCommerceNoFilterTextBox.Value IsNot Nothing AndAlso .WooCommerceNoFilterTextBox.Value > .WooCommerceNoFilterTextBox.MaxValue Then
                    Return False
                ElseIf .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then
                    Return False
                ElseIf .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then
                    Return False
                ElseIf .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then
                    Return False
                ElseIf .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then
                    Return False
                ElseIf .DispatchFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DispatchFromDateFilterDatePicker.Value < .DispatchFromDateFilterDatePicker.MinValue Then
                    Return False
                ElseIf .DispatchFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DispatchFromDateFilterDatePicker.Value > .DispatchFromDateFilterDatePicker.MaxValue Then
                    Return False
                ElseIf .DispatchToDateFilterDatePicker.Value IsNot Nothing AndAlso .DispatchToDateFilterDatePicker.Value < .DispatchToDateFilterDatePicker.MinValue Then
                    Return False
                ElseIf .DispatchToDateFilterDatePicker.Value IsNot Nothing AndAlso .DispatchToDateFilterDatePicker.Value > .DispatchToDateFilterDatePicker.MaxValue Then
                    Return False
                End If
                Return True
            End With
        End Function

        ''' <summary>
        ''' Sets the client selector's text from ClientID. It searches by ID (the second
        ''' Client_Search argument) and shows the first row's CLIENTNAME. A missing ID or an empty
        ''' result clears the text, and a failed search throws.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing,
                    .ClientID, Nothing, False, False, False, False, Nothing)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim tbl As DataTable = searchResult.Data
                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(tbl) Then
                        ' Only the first matching row is used.
                        .ClientIDFilterSelector.Value = tbl.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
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
