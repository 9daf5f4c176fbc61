' Cache entry for a query without parameters: SQLParameters returns a new empty list on each read,
' and LinqParameters copies it, so both stay empty.
Imports QUAVIRA.Common.DAL.Framework

Imports System.Data.SqlClient

Namespace DAL.Silos.ServerEdition
Public Class CacheItem
    Inherits Framework.CacheItem


    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        SQLParameters = New List(Of SqlParameter)
    End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
        LinqParameters = New List(Of SqlParameter)
        LinqParameters.AddRange(SQLParameters)
    End Get
    End Property


    Public Sub New()

    End Sub


End Class
End Namespace
