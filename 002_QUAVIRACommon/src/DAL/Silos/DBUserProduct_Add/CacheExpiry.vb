' Clears the product label list and product list caches; DBUserProduct_Add's Execute calls it
' whether or not the procedure succeeded.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.DBUserProduct_Add
Public Class CacheExpiry

#Region "Methods"

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
