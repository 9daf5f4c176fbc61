' Holds the PurchaseOrderID key for one purchase order lookup and turns it into the single input
' parameter of usp_GetPurchaseOrder. SQLParameters and LinqParameters build new lists on every
' read.
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper

Namespace DAL.Silos.PurchaseOrder

Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem


#Region " CacheKey Properties "

  Public Property PurchaseOrderID As Int32? = Nothing

#End Region

#Region " Parameters "

  Public ReadOnly Property SQLParameters As List(Of Data.SqlClient.SqlParameter)
    Get
      Dim pp As New List(Of Data.SqlClient.SqlParameter)
      pp.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
      Return pp
    End Get
  End Property

  ''' <summary>
  ''' Copies SQLParameters, so it holds exactly the one PurchaseOrderID parameter and is never
  ''' empty.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of Data.SqlClient.SqlParameter)
    Get
      Dim pp As New List(Of Data.SqlClient.SqlParameter)
      pp.AddRange(SQLParameters)
      Return pp
    End Get
  End Property

#End Region

  Public Sub New()
    ' Empty constructor used to create not-constructed object
  End Sub

  Public Sub New(PurchaseOrderID As Int32?)
    Me.PurchaseOrderID = PurchaseOrderID
  End Sub

End Class

End Namespace
