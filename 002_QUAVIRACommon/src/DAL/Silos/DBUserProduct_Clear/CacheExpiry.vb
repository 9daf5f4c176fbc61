Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUserProduct_Clear
Public Class CacheExpiry

    '********************************************************************************
    'Process caches to expire when this Process runs (Save, Update, Delete)
    '********************************************************************************

    Public Shared Sub ExpireProcessRelatedCache()

        ' Clearing the product caches makes their next Get reload products after this process
        ' runs.
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()

    End Sub

End Class
End Namespace
