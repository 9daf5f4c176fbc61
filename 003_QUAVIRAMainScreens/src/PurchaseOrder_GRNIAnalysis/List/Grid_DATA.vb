Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder_GRNIAnalysis.List
Module Grid_DATA

    ''' <summary>
    ''' Gets or sets the cache item for the grid.
    ''' </summary>
    Public Property CacheItem As CacheItem


    ''' <summary>
    ''' Checks if the cache is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not DataLayer.PurchaseOrder_GRNIAnalysisList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
