' Extends the framework cache item with the tag export's parameter lists. Both lists are rebuilt
' on every read and hold no parameters, so the export procedure runs without any, and
' LinqParameters copies SQLParameters.
Imports System.Data.SqlClient

Namespace DAL.Silos.WooCommerceExport_Tag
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
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

  End Class
End Namespace
