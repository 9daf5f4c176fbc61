' Defines the invalid-import cache entry by adding parameter lists to the framework CacheItem;
' both lists are built anew on each read.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SupplierPrice_InvalidImport
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " SQL Parameters "

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' No parameters are added, so the procedure is called without arguments.
        Dim parameters As New List(Of SqlParameter)
        Return parameters
      End Get
    End Property

#End Region

#Region " Linq Parameters "

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' Copies SQLParameters, so this list is empty too.
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

#End Region

  End Class
End Namespace
