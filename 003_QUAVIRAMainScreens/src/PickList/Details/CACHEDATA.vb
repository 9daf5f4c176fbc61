' Holds module-level references to cache entries for the pick list, its items and three product
' filter lists, and lets callers ask whether those entries can still be used. Each IsValid asks
' the data layer whether the entry still exists and checks that it has not expired. A stale
' reference is set to Nothing, so later checks fail fast and the caller has to store a new item.
Imports QUAVIRA.Common
Imports Telerik.WinControls.UI

Namespace PickList.Details

	Module SCREENDATA
		Public Property CacheItem As Common.DAL.Framework.CacheItem
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' An expiry exactly equal to the current time already counts as expired. Clearing the
			' property here means the next call returns False at the Nothing check without
			' querying the data layer.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.CacheExists(CacheItem.CacheItemID) _
				OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module

	Module Grid_DATA
		Public Property CacheItem As Common.DAL.Framework.CacheItem
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' This follows the same rule as the module above, but checks against the pick list
			' item cache.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheExists(CacheItem.CacheItemID) _
				OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module

	Module FILTER_PANEL_DATA
		Public Property ProductTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property ProductCategoryID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property ProductSubCategoryID_CACHEITEM As Common.DAL.Framework.CacheItem
		''' <summary>
		''' Only filter combo boxes whose permission is Full are checked, and the rest are skipped.
		''' So if none of the three is Full, the result is True even when all three cache items are
		''' Nothing. Checking stops at the first failure, which leaves later items untouched.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean
			If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType _
				= CloudStreet.WinForms.Security.PermissionType.Full Then
				If ProductTypeID_CACHEITEM Is Nothing Then Return False
				If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
					OrElse ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ProductTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType _
				= CloudStreet.WinForms.Security.PermissionType.Full Then
				If ProductCategoryID_CACHEITEM Is Nothing Then Return False
				If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) _
					OrElse ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ProductCategoryID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType _
				= CloudStreet.WinForms.Security.PermissionType.Full Then
				If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
				If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) _
					OrElse ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ProductSubCategoryID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when every Full-permission combo box has an existing, unexpired cache
			' item.
			Return True
		End Function
	End Module

End Namespace
