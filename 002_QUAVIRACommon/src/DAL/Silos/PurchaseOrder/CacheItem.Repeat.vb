' Carries one purchase order ID as a cache key and builds the SQL parameter list for it; both
' parameter properties create a new list on every read, and LinqParameters copies whatever
' SQLParameters yields.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.PurchaseOrder

  ''' <summary>
  ''' This is code generated. Do not modify.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property PurchaseOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim Params As New List(Of SqlParameter)

        ' A Nothing PurchaseOrderID is still added as an Int input parameter; CreateParameter
        ' decides how it is sent.
        Params.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

        Return Params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim Params As New List(Of SqlParameter)

        Params.AddRange(SQLParameters)

        Return Params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(PurchaseOrderID As Integer?)
      Me.PurchaseOrderID = PurchaseOrderID
    End Sub

  End Class

End Namespace
