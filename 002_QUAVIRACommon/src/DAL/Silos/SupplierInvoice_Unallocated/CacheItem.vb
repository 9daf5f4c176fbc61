' Holds the single optional supplier filter for a cached unallocated-invoice query and exposes it
' as the SupplierID stored-procedure parameter. LinqParameters returns a new list holding the same
' entries as SQLParameters. The parameterised constructor sets only SupplierID and leaves the base
' cache fields for the caller to fill.
Namespace DAL.Silos.SupplierInvoice_Unallocated
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Property SupplierID() As Integer?

  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      'Create parameters
      Dim parameters As New List(Of SqlClient.SqlParameter)

      parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)

      'Add properties SQLParameters
      parameters.AddRange(Me.SQLParameters)

      Return parameters
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal SupplierID As Integer?)

    Me.SupplierID = SupplierID

  End Sub


End Class
End Namespace
