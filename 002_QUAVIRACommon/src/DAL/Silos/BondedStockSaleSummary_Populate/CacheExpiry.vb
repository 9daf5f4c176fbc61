' Clears two other silos' cached items; Execute calls this from its Finally block, so it runs even
' when the procedure fails.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_Populate

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
