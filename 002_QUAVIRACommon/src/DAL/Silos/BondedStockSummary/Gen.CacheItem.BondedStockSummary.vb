' Describes one cached result of the bonded stock summary query: the purchase order and product
' filters that key it, the SQL parameters built from them, and ApplyLinq, which hands each caller
' a narrowed copy. Because API.Get accepts a cached item with no ProductID for any product,
' ApplyLinq filters those rows in memory by the product actually requested.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSummary

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property PurchaseOrderID As Integer?
    Public Property ProductID As Integer?

    ''' <summary>
    ''' Each read builds new SqlParameter objects from the current filter values, since one
    ''' parameter object cannot belong to two commands.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Always holds the same two parameters as SQLParameters, so its Count is 2 and ApplyLinq takes
    ''' the filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal PurchaseOrderID As Integer?, ByVal ProductID As Integer?)
      Me.PurchaseOrderID = PurchaseOrderID
      Me.ProductID = ProductID
    End Sub

    Public Function ApplyLinq(ByVal ProductID As Integer?) As CacheItem

      ' The copy keeps the cached purchase order but then takes the caller's ProductID, so rows
      ' cached for all products are reported under the product asked for.
      Dim linqItem As New CacheItem(PurchaseOrderID, Me.ProductID)
      linqItem.ProductID = ProductID
      linqItem.CacheItemID = CacheItemID
      linqItem.CacheExpiryMins = CacheExpiryMins
      linqItem.ExpiryDateTime = ExpiryDateTime
      linqItem.ProcName = ProcName
      linqItem.RootName = RootName
      linqItem.RootDisplayName = RootDisplayName
      linqItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' With a ProductID only rows whose PRODUCTID equals it pass; without one every row
          ' passes. For example, ProductID 5 over rows with products 5, 7, 5 keeps two rows.
          rows = From row In MasterData.AsEnumerable
                 Where If(linqItem.ProductID.HasValue, linqItem.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = linqItem.ProductID, True)
                 Select row
          ' ToList runs the query inside this Try, so a missing column or bad cast is wrapped here
          ' rather than surfacing later.
          rows = rows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for BondedStockSummary", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no match yields an empty clone with the
        ' same columns.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          linqItem.MasterData = rows.CopyToDataTable
        Else
          linqItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy gives the caller its own table rather than the cached one.
        linqItem.MasterData = MasterData.Copy
      End If

      Return linqItem

    End Function

  End Class

End Namespace
