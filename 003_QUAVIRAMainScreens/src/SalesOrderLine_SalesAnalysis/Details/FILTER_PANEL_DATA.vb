' Keeps one shared cache handle per filter combo box of the sales-analysis filter panel and
' decides whether those handles can still be reused. Because the holder is a module, the eighteen
' CacheItem properties are shared by every caller in the process rather than held per screen
' instance. IsValid walks the combo boxes in a fixed order. For each one whose permission type is
' Filtered, it requires a handle that is present, still known to the matching data-layer cache and
' not yet expired. The first failure clears that handle and ends the check with False, so handles
' later in the order stay untouched until a later call reaches them.
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base

Namespace SalesOrderLine_SalesAnalysis.Details
Friend Module FILTER_PANEL_DATA

   ''' <summary>
   ''' Each property holds the CacheItem for the combo box of the same name, and Nothing means there
   ''' is no usable handle. IsValid resets a property to Nothing once its cache entry is gone or
   ''' expired. IsValid only inspects a property when its combo box is in Filtered permission mode,
   ''' so the others may hold any value without affecting the result.
   ''' </summary>
   Public Property ClientPriceGroupID_CACHEITEM As CacheItem
   Public Property FilterSaleLocationID_CACHEITEM As CacheItem
   Public Property DispatchLocationID_CACHEITEM As CacheItem
   Public Property ClientTypeID_CACHEITEM As CacheItem
   Public Property DeliveryMethodID_CACHEITEM As CacheItem
   Public Property ProductTypeID_CACHEITEM As CacheItem
   Public Property ProductCategoryID_CACHEITEM As CacheItem
   Public Property ProductSubCategoryID_CACHEITEM As CacheItem
   Public Property ProductTagID_CACHEITEM As CacheItem
   Public Property RegionID_CACHEITEM As CacheItem
   Public Property ProducerID_CACHEITEM As CacheItem
   Public Property StockTypeID_CACHEITEM As CacheItem
   Public Property VarietyID_CACHEITEM As CacheItem
   Public Property ColourID_CACHEITEM As CacheItem
   Public Property FilterOrderStatusID_CACHEITEM As CacheItem
   Public Property AccountManagerUID_CACHEITEM As CacheItem
   Public Property SaleByUID_CACHEITEM As CacheItem
   Public Property PaymentMethodID_CACHEITEM As CacheItem

   ''' <summary>
   ''' Returns True only when every combo box in Filtered mode has a live handle. Combo boxes with
   ''' any other permission type are skipped entirely, so if none is in Filtered mode the result is
   ''' True even when all eighteen properties are Nothing. A False result means at least one handle
   ''' is missing or stale. If it was stale, it has already been cleared here.
   ''' </summary>
   Public Function IsValid(fields As Fields) As Boolean

      ' Every block follows the same pattern: check the permission type, then the handle, then the
      ' data-layer cache. When adding a filter, copy this shape and pair the property with the
      ' data-layer class that owns that combo box's list.
      If fields.ClientPriceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         ' A Nothing handle returns False without changing any other property.
         If ClientPriceGroupID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' OrElse short-circuits, so the expiry is read only when the data layer still reports
            ' the cache ID. Expiry uses <=, so an item whose ExpiryDateTime is 10:00:00 already
            ' counts as stale when Now is exactly 10:00:00.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupID_CACHEITEM.CacheItemID) = False OrElse
               ClientPriceGroupID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ' Clearing the handle makes the next IsValid call fail at the Nothing check rather
               ' than querying the data layer again for the same dead ID.
               ClientPriceGroupID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.FilterSaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If FilterSaleLocationID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' Sale location is checked against Location_CompositeList, while dispatch location
            ' below uses Location_SimpleList. The two location handles therefore point into
            ' different caches and cannot be swapped.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_CompositeList.CacheExists(FilterSaleLocationID_CACHEITEM.CacheItemID) = False OrElse
               FilterSaleLocationID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               FilterSaleLocationID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.DispatchLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If DispatchLocationID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' The dispatch handle must come from the Location_SimpleList cache. A handle created
            ' from the composite list would fail this check and be cleared.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DispatchLocationID_CACHEITEM.CacheItemID) = False OrElse
               DispatchLocationID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               DispatchLocationID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ClientTypeID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) = False OrElse
               ClientTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ClientTypeID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.DeliveryMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If DeliveryMethodID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryMethod_List.CacheExists(DeliveryMethodID_CACHEITEM.CacheItemID) = False OrElse
               DeliveryMethodID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               DeliveryMethodID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ProductTypeID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False OrElse
               ProductTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ProductTypeID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ProductCategoryID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' Category and subcategory each have their own cache class and handle, so either one
            ' can expire and be cleared independently of the other.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False OrElse
               ProductCategoryID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ProductCategoryID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ProductSubCategoryID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False OrElse
               ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ProductSubCategoryID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ProductTagID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) = False OrElse
               ProductTagID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ProductTagID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.RegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If RegionID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.CacheExists(RegionID_CACHEITEM.CacheItemID) = False OrElse
               RegionID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               RegionID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ProducerID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False OrElse
               ProducerID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ProducerID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If StockTypeID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) = False OrElse
               StockTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               StockTypeID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.VarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If VarietyID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheExists(VarietyID_CACHEITEM.CacheItemID) = False OrElse
               VarietyID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               VarietyID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If ColourID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False OrElse
               ColourID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               ColourID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.FilterOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If FilterOrderStatusID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderStatus.CacheExists(FilterOrderStatusID_CACHEITEM.CacheItemID) = False OrElse
               FilterOrderStatusID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               FilterOrderStatusID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If AccountManagerUID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' The account manager and the sale-by user below both look up DBUser_SimpleList, yet
            ' each keeps its own handle and expiry. One can be cleared while the other stays
            ' valid.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) = False OrElse
               AccountManagerUID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               AccountManagerUID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.SaleByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If SaleByUID_CACHEITEM Is Nothing Then
            Return False
         Else
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUID_CACHEITEM.CacheItemID) = False OrElse
               SaleByUID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               SaleByUID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      If fields.PaymentMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Filtered Then
         If PaymentMethodID_CACHEITEM Is Nothing Then
            Return False
         Else
            ' Payment method is the last check in the order, so its handle is only examined and
            ' cleared once every earlier Filtered combo box has passed.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PaymentMethod.CacheExists(PaymentMethodID_CACHEITEM.CacheItemID) = False OrElse
               PaymentMethodID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
               PaymentMethodID_CACHEITEM = Nothing
               Return False
            End If
         End If
      End If

      ' Reached only when no Filtered combo box failed during this pass, and in that case no
      ' property was modified.
      Return True
   End Function

End Module
End Namespace
