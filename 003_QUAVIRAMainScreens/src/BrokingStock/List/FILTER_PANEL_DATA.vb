' Decides whether the cached location list behind the location filter can still be used, and
' clears the stored entry when its cache no longer exists or has expired.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework

Namespace BrokingStock.List

	Module FILTER_PANEL_DATA

#Region "LocationID data"

		Public Property LocationID_CACHEITEM As CacheItem

	  Public Function IsValid(fields As Fields) As Boolean

			' Only a Filtered permission depends on the cached list, so any other permission type
			' passes without checking the cache.
			If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Filtered Then
				Return True
			End If

			If LocationID_CACHEITEM Is Nothing Then
				Return False
			Else
				If Not Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) _
					Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					LocationID_CACHEITEM = Nothing
					Return False
				Else
					Return True
				End If
			End If

		End Function

#End Region

	End Module

End Namespace
