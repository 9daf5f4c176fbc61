' Holds the cached data sources behind three filter combo boxes (location, default stock location
' and producer) in module-level properties that every caller shares. IsValid checks each combo box
' whose current permission is Read. For each such combo box, the matching cache item must be set,
' must still exist in its data-layer cache, and must not have expired. Any stale item is cleared.
Imports CloudStreet.WinForms.Controls.Base

Namespace StockTarget.List

Module FILTER_PANEL_DATA

	Public Property LocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Property DefaultStockLocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	''' <summary>
	''' Stops at the first filter that fails and returns False, so in that call the filters after it
	''' are not checked and their stale items are not cleared.
	''' </summary>
	Public Function IsValid(ByVal fields As Fields) As Boolean

		' Only a Read permission triggers these checks; any other permission type skips the block,
		' so an empty cache item is then accepted.
		If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
			If LocationID_CACHEITEM Is Nothing Then
				Return False
			End If
			' Stale means the data layer no longer holds this ID, or the expiry is at or before
			' now; an expiry equal to the current time already fails.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) _
							OrElse LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				' Once cleared, the next call fails at the Nothing check without querying the
				' cache again.
				LocationID_CACHEITEM = Nothing
				Return False
			End If
		End If

		If fields.DefaultStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
			If DefaultStockLocationID_CACHEITEM Is Nothing Then
				Return False
			End If
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(DefaultStockLocationID_CACHEITEM.CacheItemID) _
							OrElse DefaultStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				DefaultStockLocationID_CACHEITEM = Nothing
				Return False
			End If
		End If

		If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
			If ProducerID_CACHEITEM Is Nothing Then
				Return False
			End If
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) _
							OrElse ProducerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				ProducerID_CACHEITEM = Nothing
				Return False
			End If
		End If

		Return True

	End Function

End Module

End Namespace
