' Adds the system date procedure's parameter lists to the framework cache item; both lists are
' empty.
Imports System.Data.SqlClient

Namespace DAL.Silos.SysDate
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)


            Return parameters

        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)

            ' Copies into a second new list, so callers never share the list that SQLParameters
            ' returned.
            parameters.AddRange(SQLParameters())

            Return parameters

        End Get
    End Property


End Class
End Namespace
