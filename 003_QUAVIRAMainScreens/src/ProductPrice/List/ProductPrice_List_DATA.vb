' Keeps, in two shared modules, the cache handles the product price list screen depends on, and
' checks whether each handle still points at live cached data. Grid_DATA covers the grid's own
' result set plus three lookup lists, while FILTER_PANEL_DATA covers the six lookup lists behind
' the filter combo boxes. Each IsValid call tests its handles in a fixed order, clears the first
' stale one it meets to Nothing and returns False at once, so handles after it are not examined on
' that call. Module properties are process-wide, so every caller in this namespace sees the same
' handles.
Imports QUAVIRA.Common

Namespace ProductPrice.List
Friend Module Grid_DATA
	''' <summary>
	''' Required handle for the grid's data; the three handles below are optional lookups.
	''' </summary>
	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ClientTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property StockTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProductID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		' The result defaults to True and is only overridden by the early Return False branches.
		IsValid = True

		' An absent main handle fails without any data-layer call and without changing any
		' property.
		If (CacheItem Is Nothing) Then
			Return False
		ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheExists(CacheItem.CacheItemID) _
				Or CacheItem.ExpiryDateTime <= Date.Now) Then

			' Stale means the data layer no longer holds the cache id or the expiry is at or
			' before now, e.g. an item expiring at 10:00 is already stale when checked at 10:00.
			' Or (not OrElse) evaluates both operands, so CacheExists runs even when the expiry
			' alone decides. Clearing the property means the next call finds it Nothing and fails
			' on the null test instead.
			CacheItem = Nothing
			Return False
		End If

		' Unlike the main handle, a lookup handle left as Nothing is accepted; only a handle that
		' is set but stale makes the grid data invalid.
		If (Not (ClientTypeID_CACHEITEM Is Nothing)) Then
			If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) _
					Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ClientTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (Not (StockTypeID_CACHEITEM Is Nothing)) Then
			If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) _
					Or StockTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				StockTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (Not (ProductID_CACHEITEM Is Nothing)) Then
			If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) _
					Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ProductID_CACHEITEM = Nothing
				Return False
			End If
		End If
	End Function
End Module

Friend Module FILTER_PANEL_DATA
	'========================================
	' DATA - Filter Items
	'----------------------------------------
	Public Property ClientTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property StockTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	''' <summary>
	''' A combo box's handle is checked only when that control's current permission is FullAccess;
	''' under any other permission type the handle is ignored, even if stale or missing.
	''' </summary>
	Public Function IsValid(ByVal fields As Fields) As Boolean
		IsValid = True

		If (fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			' A missing handle fails here but, unlike a stale one, leaves the property untouched.
			If (ClientTypeID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) _
					Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ClientTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			If (StockTypeID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) _
					Or StockTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				StockTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			If (ProductTypeID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
					Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ProductTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			If (ProductCategoryID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) _
					Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ProductCategoryID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			If (ProductSubCategoryID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) _
					Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ProductSubCategoryID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If (fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess) Then
			If (ProducerID_CACHEITEM Is Nothing) Then
				Return False
			ElseIf (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) _
					Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

				ProducerID_CACHEITEM = Nothing
				Return False
			End If
		End If
	End Function
End Module
End Namespace
