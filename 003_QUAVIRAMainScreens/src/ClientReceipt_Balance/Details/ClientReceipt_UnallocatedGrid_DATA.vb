Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientReceipt_Balance.Details
Module ClientReceipt_UnallocatedGrid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Valid while the cached rows still exist and have not expired; a stale item is dropped.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not DataLayer.ClientReceipt_Unallocated.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
