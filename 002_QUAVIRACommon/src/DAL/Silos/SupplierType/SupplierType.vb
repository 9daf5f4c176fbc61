' Gives supplier types a cache item with no query parameters and a cache-expiry helper that
' API.Save and API.Delete call in their Finally blocks. Both expiry subs empty the same six cache
' lists, reached through RENNONOR.DataLayer: five supplier-related lists and this type's own list.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SupplierType

Public Class CacheExpiry
    ''' <summary>
    ''' Drops every entry of each list, not only the entries tied to the changed supplier type.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        'Clear cache item for all CacheItems that could be affected by this Save

        Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear

        Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheItemList.Clear
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
        'Clear cache item for all CacheItems that could be affected by this Delete

        Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear
        Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear

        Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheItemList.Clear
    End Sub

End Class

Public Class CacheItem : Inherits Framework.CacheItem

    ''' <summary>
    ''' Always empty, because usp_GetSupplierType is called without parameters, so one cached result
    ''' serves every Get.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
          Dim parameters As New List(Of SqlClient.SqlParameter)
            Return parameters
        End Get
    End Property
    
    ''' <summary>
    ''' Also empty, being a copy of SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

End Class
End Namespace
