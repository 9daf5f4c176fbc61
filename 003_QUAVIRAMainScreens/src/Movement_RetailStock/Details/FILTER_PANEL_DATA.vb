' Decides whether the cached lookup lists behind the eight filter combo boxes of the retail stock
' movement details screen can still be reused. The public CacheItem properties hold this shared
' state, one per combo box. IsValid reads them against a Fields instance. It checks only combo
' boxes whose current permission type is Value, and each of those needs a stored cache item whose
' cache still exists in the matching data-layer list and has not yet expired.
Imports RENNONOR = QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace Movement_RetailStock.Details

Module FILTER_PANEL_DATA
	''' <summary>
	''' Each property holds the cache handle for one combo box's data source. Nothing means no
	''' usable cache, and IsValid resets a property to Nothing once its cache is gone or expired.
	''' </summary>
	Public Property ProductTypeID_CACHEITEM As CacheItem
	Public Property ProductCategoryID_CACHEITEM As CacheItem
	Public Property ProductSubCategoryID_CACHEITEM As CacheItem
	Public Property ProducerID_CACHEITEM As CacheItem
	Public Property SearchRegionID_CACHEITEM As CacheItem
	Public Property ProductTagID_CACHEITEM As CacheItem
	Public Property ProductVarietyID_CACHEITEM As CacheItem
	Public Property ColourID_CACHEITEM As CacheItem

	''' <summary>
	''' Returns False at the first failed check, so later properties are neither inspected nor
	''' cleared in that call. Combo boxes with other permission types are skipped, so if none is in
	''' the Value state the result is True.
	''' </summary>
	Public Function IsValid(fields As Fields) As Boolean
		' Only a combo box in the Value permission state needs a cache; any other state skips the
		' whole block.
		If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProductTypeID_CACHEITEM Is Nothing Then Return False
			' The cache is stale when the data layer no longer holds its id or its expiry has been
			' reached; an expiry exactly equal to now counts as expired.
			If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or
			 ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				' Clearing the property makes later calls fail at the Nothing check without asking
				' the data layer again.
				ProductTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProductCategoryID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or
			 ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductCategoryID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) Or
			 ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductSubCategoryID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProducerID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) Or
			 ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProducerID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.SearchRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If SearchRegionID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.Region_SimpleList.CacheExists(SearchRegionID_CACHEITEM.CacheItemID) Or
			 SearchRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				SearchRegionID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProductTagID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) Or
			 ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductTagID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ProductVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ProductVarietyID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.Variety.CacheExists(ProductVarietyID_CACHEITEM.CacheItemID) Or
			 ProductVarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ProductVarietyID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Value Then
			If ColourID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) Or
			 ColourID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				ColourID_CACHEITEM = Nothing
				Return False
			End If
		End If
		Return True
	End Function
End Module

End Namespace
