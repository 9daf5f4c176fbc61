' Builds fresh parameter lists for ActionPriority cache items; each read of either property
' returns a new list, so callers never share or change a stored list.
Namespace DAL.Silos.ActionPriority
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

                ' LinqParameters starts from a copy of whatever SQLParameters returns, which here
                ' is an empty list, so both lists are empty.
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

    End Class
End Namespace
