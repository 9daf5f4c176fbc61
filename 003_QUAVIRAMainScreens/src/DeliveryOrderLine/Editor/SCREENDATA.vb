' Holds the screen's cached data entries and checks them before use. IsValid fails when the main
' entry is missing, no longer in the data layer or past its expiry. It clears whichever entry
' failed, so callers must re-create it.
Imports QUAVIRA.Common.DAL.Framework

Namespace DeliveryOrderLine.Editor

	Friend Module SCREENDATA

#Region "CACHEITEM : CREATED IN CODEUNIT"
		Public Property CacheItem As CacheItem
#End Region

#Region "CACHEITEM : CREATED IN PICKCODE"
		Public Property DeliveryServiceLevelIDComboBox_CACHEITEM As CacheItem
#End Region

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' Or evaluates both sides, so CacheExists is called even when the expiry check alone
			' would fail.
			If Not Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine.CacheExists(CacheItem.CacheItemID) Or DateTime.Now >= CacheItem.ExpiryDateTime Then
				'CACHEITEM IS INVALID
				CacheItem = Nothing
				Return False
			End If

#Region "PICKCODE CACHEITEM VALIDATION"
			' The pick-list entry is optional, so a missing one passes, but one that is set must
			' still exist and be unexpired.
			If DeliveryServiceLevelIDComboBox_CACHEITEM IsNot Nothing Then
				If Not Common.Helpers.RENNONOR.DataLayer.DeliveryServiceLevel.CacheExists(DeliveryServiceLevelIDComboBox_CACHEITEM.CacheItemID) Or DateTime.Now >= DeliveryServiceLevelIDComboBox_CACHEITEM.ExpiryDateTime Then
					'PICKCODE : CACHEITEM IS INVALID
					DeliveryServiceLevelIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
#End Region

			Return True
		End Function

	End Module

End Namespace
