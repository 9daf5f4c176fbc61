' Clears the cached result lists kept on RENNONOR.DataLayer for BrokingBondedStock,
' BrokingStock_CombinedList and Movement_WineSearcherReport. API calls these methods after every
' save and every delete.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BrokingBondedStock
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()

            Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
            Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear

        End Sub

        ''' <summary>
        ''' Clears the same three lists as the save case.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
            Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear

        End Sub
    End Class
End Namespace
