' Holds the lookup key for a single-supplier cache entry, a nullable supplier ID, on top of the
' shared framework cache item. Both parameter properties build a new list on every read, and
' LinqParameters only copies the SQL set, which here is one integer input named SupplierID.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Supplier

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property SupplierID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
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

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(SupplierID As Integer?)
      MyBase.New
      Me.SupplierID = SupplierID
    End Sub

  End Class

End Namespace
