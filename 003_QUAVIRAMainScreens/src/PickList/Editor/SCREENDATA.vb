' Module-level cache items shared by every pick list editor in the process: the loaded record and
' the two depot lists. IsValid checks that they still exist and have not expired.
Namespace PickList.Editor
    Module SCREENDATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property FromLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ToLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both sides, and an expiry equal to the current time counts as expired.
            ' A stale CacheItem is set to Nothing, so later calls return False immediately.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now() Then
                CacheItem = Nothing
                Return False
            End If

            ' A Nothing combo cache still passes. Checking stops at the first stale item, so any
            ' items after it are neither checked nor cleared.
            If FromLocationIDComboBox_CACHEITEM IsNot Nothing Then
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(FromLocationIDComboBox_CACHEITEM.CacheItemID) Or FromLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    FromLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ToLocationIDComboBox_CACHEITEM IsNot Nothing Then
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(ToLocationIDComboBox_CACHEITEM.CacheItemID) Or ToLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    ToLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
End Namespace
