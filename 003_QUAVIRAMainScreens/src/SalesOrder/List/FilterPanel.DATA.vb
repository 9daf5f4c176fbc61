' Keeps one cache item per filter combo box on the sales order list filter panel and decides
' whether the cached data behind the visible combo boxes can still be used. IsValid checks the
' seven combo boxes in a fixed order. For each one whose permission is VISIBLE, it needs a stored
' cache item whose entry still exists in the matching data-layer list and whose expiry is still in
' the future. The properties belong to the module, so every caller shares them, and IsValid sets
' to Nothing any item it finds stale.
Imports CloudStreet
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.List
  Module FILTER_PANEL_DATA

#Region "FILTER FIELDS"

#Region "SELECTION CONTROLS"

    ''' <summary>
    ''' Cache Item used to store combo box data for: FilterSaleLocationID
    ''' </summary>
    ''' <remarks></remarks>
    Property FilterSaleLocationID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: ClientTypeID
    ''' </summary>
    ''' <remarks></remarks>
    Property ClientTypeID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: AccountManagerUID
    ''' </summary>
    ''' <remarks></remarks>
    Property AccountManagerUID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: SaleByUID
    ''' </summary>
    ''' <remarks></remarks>
    Property SaleByUID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: FilterOrderStatusID
    ''' </summary>
    ''' <remarks></remarks>
    Property FilterOrderStatusID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: StockTypeID
    ''' </summary>
    ''' <remarks></remarks>
    Property StockTypeID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache Item used to store combo box data for: PaymentMethodID
    ''' </summary>
    ''' <remarks></remarks>
    Property PaymentMethodID_CACHEITEM As Common.DAL.Framework.CacheItem

#End Region 'SELECTION CONTROLS

#End Region 'FILTER FIELDS

#Region "PROPERTIES"

#Region "METHODS"

    ''' <summary>
    ''' Stops at the first failing combo box, so later items are neither checked nor cleared in that
    ''' call. For example, if both ClientTypeID and StockTypeID are stale, one call clears only
    ''' ClientTypeID and returns False.
    ''' </summary>
    Function IsValid(ByVal fields As Fields) As Boolean

      ' The Is Nothing test must come before the ElseIf, because the ElseIf reads CacheItemID and
      ' would fail on an empty property. Combo boxes with any permission other than VISIBLE skip
      ' both branches.
      If fields.FilterSaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso FilterSaleLocationID_CACHEITEM Is Nothing Then
        ' A visible combo box with no cache item yet means its list has not been loaded, so the
        ' cached data as a whole cannot be used.
        Return False
      ElseIf fields.FilterSaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.Location_CompositeList.CacheExists(FilterSaleLocationID_CACHEITEM.CacheItemID) _
          Or FilterSaleLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          ' Clearing the stale item means the next call fails on the Is Nothing branch instead of
          ' asking the data layer again. An expiry exactly equal to Date.Now counts as expired.
          FilterSaleLocationID_CACHEITEM = Nothing
          Return False
      End If

      ' The same two-branch pattern repeats for each combo box. Only the cache item and the
      ' data-layer list whose cache is checked change.
      If fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso ClientTypeID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) _
          Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          ClientTypeID_CACHEITEM = Nothing
          Return False
      End If

      ' Account manager and sale-by use the same DBUser_SimpleList cache but keep separate cache
      ' items, so either one can expire or be cleared without the other.
      If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso AccountManagerUID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) _
          Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          AccountManagerUID_CACHEITEM = Nothing
          Return False
      End If

      ' Checked after the account manager, so a stale AccountManagerUID item returns before this
      ' item is looked at.
      If fields.SaleByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso SaleByUID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.SaleByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUID_CACHEITEM.CacheItemID) _
          Or SaleByUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          SaleByUID_CACHEITEM = Nothing
          Return False
      End If

      ' Order status items are checked against the SalesOrderStatus cache rather than a list
      ' cache.
      If fields.FilterOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso FilterOrderStatusID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.FilterOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.SalesOrderStatus.CacheExists(FilterOrderStatusID_CACHEITEM.CacheItemID) _
          Or FilterOrderStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          FilterOrderStatusID_CACHEITEM = Nothing
          Return False
      End If

      If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso StockTypeID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) _
          Or StockTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          StockTypeID_CACHEITEM = Nothing
          Return False
      End If

      ' This is the last check. A failure here means all six earlier visible combo boxes already
      ' passed.
      If fields.PaymentMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso PaymentMethodID_CACHEITEM Is Nothing Then
        Return False
      ElseIf fields.PaymentMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.VISIBLE _
        AndAlso (Not RENNONOR.DataLayer.PaymentMethod.CacheExists(PaymentMethodID_CACHEITEM.CacheItemID) _
          Or PaymentMethodID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          PaymentMethodID_CACHEITEM = Nothing
          Return False
      End If

      ' Reached only when every visible combo box passed both checks. If no combo box is visible,
      ' nothing is required and the result is True.
      Return True
    End Function

#End Region 'METHODS

#End Region 'PROPERTIES

  End Module
End Namespace
