' Holds the module-wide cache item for the selector grid and checks it. IsValid fails when
' CacheItem is Nothing, when its cache entry is missing or when it has expired, and it clears
' CacheItem in the last two cases.
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_Search
Imports QUAVIRA.Common.SecuritySessionProvider

Namespace SalesOrderLine_RotationNo.Selector
Friend Module Grid_DATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If IsNothing(CacheItem) Then
            Return False
        End If

        ' An expiry time equal to now counts as expired.
        If Not (QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheExists(CacheItem.CacheItemID)) OrElse
           (CacheItem.ExpiryDateTime <= Date.Now) Then

            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
