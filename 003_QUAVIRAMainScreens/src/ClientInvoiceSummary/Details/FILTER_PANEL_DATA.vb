' Decides whether the cached sale-by filter list may be reused. The check runs only when the combo
' box permission is Anyone; any other permission always passes.
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers

Namespace ClientInvoiceSummary.Details
Module FILTER_PANEL_DATA

	Public Property SaleByUID_CACHEITEM As CacheItem

	Public Function IsValid(fields As Fields) As Boolean

		If fields.SaleByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Anyone Then
			If SaleByUID_CACHEITEM Is Nothing Then Return False
			If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUID_CACHEITEM.CacheItemID) Or SaleByUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
				' Drops the stale item so that later calls fail at once on the Nothing check
				' above.
				SaleByUID_CACHEITEM = Nothing
				Return False
			End If
		End If
		Return True
	End Function

End Module
End Namespace
