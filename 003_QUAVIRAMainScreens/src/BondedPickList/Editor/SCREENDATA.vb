' Holds module-wide cache entries for the editor: one main CacheItem and one for each of three
' combo box lists, all shared by every caller in the process. IsValid checks each entry against
' the data layer and its expiry time, clears the first stale one to Nothing and reports False.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework

Namespace BondedPickList.Editor
	Module SCREENDATA
		Public Property CacheItem As CacheItem

		Public Property BondedPickListTypeIDComboBox_CACHEITEM As CacheItem
		Public Property FromLocationIDComboBox_CACHEITEM As CacheItem
		Public Property ToLocationIDComboBox_CACHEITEM As CacheItem

		Public Function IsValid() As Boolean
			' A missing main entry always makes the data invalid, while the combo box entries
			' below are optional and skipped when Nothing.
			If CacheItem Is Nothing Then Return False

			' Or evaluates both sides, so the expiry is read even when the cache id is gone; an
			' expiry equal to Date.Now already counts as stale.
			If Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheExists(CacheItem.CacheItemID) = False Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
				CacheItem = Nothing
				Return False
			End If

			' Checks stop at the first stale entry, so entries after it are neither checked nor
			' cleared during that call.
			If BondedPickListTypeIDComboBox_CACHEITEM IsNot Nothing Then
				If Common.Helpers.RENNONOR.DataLayer.BondedPickListType.CacheExists(BondedPickListTypeIDComboBox_CACHEITEM.CacheItemID) = False Or Date.Compare(BondedPickListTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
					BondedPickListTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If FromLocationIDComboBox_CACHEITEM IsNot Nothing Then
				If Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(FromLocationIDComboBox_CACHEITEM.CacheItemID) = False Or Date.Compare(FromLocationIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
					FromLocationIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If ToLocationIDComboBox_CACHEITEM IsNot Nothing Then
				If Common.Helpers.RENNONOR.DataLayer.Location_ByBondedPickListType.CacheExists(ToLocationIDComboBox_CACHEITEM.CacheItemID) = False Or Date.Compare(ToLocationIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
					ToLocationIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True
		End Function

	End Module
End Namespace
