' Tracks which cached lookup lists back the stock-total filter panel's drop-downs and decides
' whether they can still be reused. The properties are module-level, so every caller shares them.
' IsValid walks the filters in a fixed order and fails as soon as one visible filter lacks a
' usable cache item.
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Stock_Total.List
Module FILTER_PANEL_DATA

#Region " Constants "

#End Region

#Region " Events "

#End Region

#Region " Properties "

	''' <summary>
	''' Each property stays Nothing until set from outside, and IsValid resets it to Nothing once
	''' its cache entry is gone or expired.
	''' </summary>
	Public Property FilterSupplierQuoteID_CACHEITEM As CacheItem
	Public Property ProductTypeID_CACHEITEM As CacheItem
	Public Property ProductCategoryID_CACHEITEM As CacheItem
	Public Property ProductSubCategoryID_CACHEITEM As CacheItem
	Public Property ProductTagID_CACHEITEM As CacheItem
	Public Property ProducerID_CACHEITEM As CacheItem

#End Region

#Region " Methods "

	''' <summary>
	''' Only filters whose combo box permission is Visible are checked, so hidden filters never make
	''' the result False. The first failure returns at once, so cache items of later filters are
	''' neither checked nor cleared in that call.
	''' </summary>
	Function IsValid(ByVal fields As Fields) As Boolean
		If fields.FilterSupplierQuoteIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If FilterSupplierQuoteID_CACHEITEM Is Nothing Then Return False

			' An expiry equal to the current time already counts as stale: an item expiring at
			' 10:00:00 fails when checked at 10:00:00.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheExists(FilterSupplierQuoteID_CACHEITEM.CacheItemID) Or FilterSupplierQuoteID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				' Once cleared, the next call fails at the Nothing check without asking the cache.
				FilterSupplierQuoteID_CACHEITEM = Nothing

				Return False
			End If
		End If

		If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If ProductTypeID_CACHEITEM Is Nothing Then Return False

			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductTypeID_CACHEITEM = Nothing

				Return False
			End If
		End If

		If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If ProductCategoryID_CACHEITEM Is Nothing Then Return False

			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductCategoryID_CACHEITEM = Nothing

				Return False
			End If
		End If

		If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False

			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductSubCategoryID_CACHEITEM = Nothing

				Return False
			End If
		End If

		If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If ProductTagID_CACHEITEM Is Nothing Then Return False

			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) Or ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductTagID_CACHEITEM = Nothing

				Return False
			End If
		End If

		If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
			If ProducerID_CACHEITEM Is Nothing Then Return False

			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProducerID_CACHEITEM = Nothing

				Return False
			End If
		End If

		' Reached when every visible filter has a live cache item, or when no filter is visible.
		Return True
	End Function

#End Region

#Region " Classes "

#End Region

End Module
End Namespace
