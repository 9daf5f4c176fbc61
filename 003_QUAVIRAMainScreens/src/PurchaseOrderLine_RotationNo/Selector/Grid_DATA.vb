' Keeps one shared cache reference for the selector grid and checks whether that reference can
' still be used.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Security
Namespace PurchaseOrderLine_RotationNo.Selector


Friend Module Grid_DATA
    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the reference makes later calls return False at the Nothing check without
            ' consulting the cache store.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function


End Module
End Namespace
