Imports System.Data.SqlClient

Namespace DAL.Silos.SupplierPrice_ValidImport
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' The procedure takes no parameters; each read returns a new empty list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            Return params
        End Get
    End Property

    ''' <summary>
    ''' A new list on each read, so callers can add to it without changing SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

End Class
End Namespace
