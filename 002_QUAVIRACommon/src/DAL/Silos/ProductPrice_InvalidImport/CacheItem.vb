' Supplies the parameter lists for the parameterless invalid-import procedure: SQLParameters
' builds a new empty list on each read, and LinqParameters returns another new list copied from
' it.
Imports System.Data.SqlClient

Namespace DAL.Silos.ProductPrice_InvalidImport
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "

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

#End Region

  End Class
End Namespace
