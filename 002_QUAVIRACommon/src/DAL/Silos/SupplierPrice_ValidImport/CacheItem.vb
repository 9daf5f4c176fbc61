' Extends the framework cache item with the parameter lists for the stored-procedure lookup; both
' lists are built fresh on every read and come back empty.
Imports System.Data.SqlClient

Namespace DAL.Silos.SupplierPrice_ValidImport
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list on each read, so anything added by a caller never reaches later reads.
            Dim parameters As New List(Of SqlParameter)

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class
End Namespace
