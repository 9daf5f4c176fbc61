Imports System.Data.SqlClient

Namespace DAL.Silos.SysDateTime
''' <summary>
''' Parameter source for the SysDateTime procedure, which is called without arguments.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            ' A new empty list is built on every read, so callers never share one instance.
            Dim params As New List(Of SqlParameter)


            Return params

        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            ' Copies the SQL parameters into a fresh list; currently always empty.
            Dim params As New List(Of SqlParameter)

            params.AddRange(SQLParameters())

            Return params

        End Get
    End Property


End Class
End Namespace
