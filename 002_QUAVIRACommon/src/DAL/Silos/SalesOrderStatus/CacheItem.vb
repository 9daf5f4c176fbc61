' Adds no query inputs to the shared Framework.CacheItem state: SQLParameters returns a new empty
' list on each read, so the status procedure runs without parameters, and LinqParameters returns a
' copy of that empty list.
Namespace DAL.Silos.SalesOrderStatus
Public Class CacheItem
    Inherits Framework.CacheItem
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Return parameters
        End Get
    End Property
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
