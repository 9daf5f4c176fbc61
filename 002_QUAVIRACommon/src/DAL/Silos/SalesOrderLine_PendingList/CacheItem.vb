' Holds the five optional filter values for the pending sales order line list and turns them into
' stored procedure parameters. It can also derive a narrower result from rows that are already
' loaded. SQLParameters builds one Int input parameter per filter, and LinqParameters returns a
' copy of that list. ApplyLinq reads this item's MasterData, keeps the rows that match a new set
' of filters, and returns a new item that carries this item's cache metadata, so a filtered
' request can be answered from a broader loaded result.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_PendingList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DispatchLocationID As Integer?
    Public Property ProductID As Integer?
    Public Property StockTypeID As Integer?
    Public Property SaleByUID As Integer?
    Public Property SaleLocationID As Integer?

    ''' <summary>
    ''' Builds a fresh list on every read, with one parameter per filter in a fixed order; a Nothing
    ''' filter is still passed to ParameterHelper.CreateParameter rather than left out.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, SaleByUID))
            parameters.Add(ParameterHelper.CreateParameter("SaleLocationID", SqlDbType.Int, ParameterDirection.Input, SaleLocationID))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list each time, holding the same five parameters as SQLParameters, so its
    ''' count is five whenever it is read.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub


    Public Sub New(
          ByVal DispatchLocationID As Integer?,
          ByVal ProductID As Integer?,
          ByVal StockTypeID As Integer?,
          ByVal SaleByUID As Integer?,
          ByVal SaleLocationID As Integer?
        )

        Me.DispatchLocationID = DispatchLocationID
        Me.ProductID = ProductID
        Me.StockTypeID = StockTypeID
        Me.SaleByUID = SaleByUID
        Me.SaleLocationID = SaleLocationID

    End Sub

    ''' <summary>
    ''' Filters run on this item's MasterData, not on a new query. A Nothing argument matches every
    ''' row for that column, and a value keeps only rows whose column equals it; for example
    ''' ApplyLinq(Nothing, 5, Nothing, Nothing, Nothing) keeps just the rows whose PRODUCTID is 5.
    ''' </summary>
    Public Function ApplyLinq(
          ByVal DispatchLocationID As Integer?,
          ByVal ProductID As Integer?,
          ByVal StockTypeID As Integer?,
          ByVal SaleByUID As Integer?,
          ByVal SaleLocationID As Integer?
        ) As CacheItem

        ' The constructor copies this item's filters, but each one is overwritten by the arguments
        ' straight after, so only the arguments decide the filter.
        Dim newItem As New CacheItem(Me.DispatchLocationID, Me.ProductID, Me.StockTypeID, Me.SaleByUID, Me.SaleLocationID)
        newItem.DispatchLocationID = DispatchLocationID
        newItem.ProductID = ProductID
        newItem.StockTypeID = StockTypeID
        newItem.SaleByUID = SaleByUID
        newItem.SaleLocationID = SaleLocationID

        ' change defaults to super agg item values
        newItem.CacheItemID = CacheItemID
        ' Cache identity, expiry and procedure names come from the source item, so the derived
        ' item shares its CacheItemID and ExpiryDateTime.
        newItem.CacheExpiryMins = CacheExpiryMins
        newItem.ExpiryDateTime = ExpiryDateTime
        newItem.ProcName = ProcName
        newItem.RootName = RootName
        newItem.RootDisplayName = RootDisplayName

        ' The max-rows flag is carried over because the filtered rows come from a set that may
        ' already have been trimmed.
        newItem.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = From row In MasterData.AsEnumerable()
                       Where If(newItem.DispatchLocationID.HasValue, newItem.DispatchLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.DISPATCHLOCATIONID) = newItem.DispatchLocationID, True) AndAlso
                             If(newItem.ProductID.HasValue, newItem.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = newItem.ProductID, True) AndAlso
                             If(newItem.StockTypeID.HasValue, newItem.StockTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = newItem.StockTypeID, True) AndAlso
                             If(newItem.SaleByUID.HasValue, newItem.SaleByUID.HasValue AndAlso row.Field(Of Integer?)(Fields.SALEBYUID) = newItem.SaleByUID, True) AndAlso
                             If(newItem.SaleLocationID.HasValue, newItem.SaleLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.SALELOCATIONID) = newItem.SaleLocationID, True)
                       Select row
                ' Forces the deferred query to run here, so errors from reading row fields surface
                ' inside this Try instead of wherever rows is later enumerated.
                rows = rows.ToList()
            Catch ex As Exception
                ' The filtering failure is rethrown with a message naming this list, keeping the
                ' original as the inner exception.
                Throw New Exception("Linq filtering exception for SalesOrderLine_PendingList", ex)
            End Try

            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so an empty match falls to Clone,
                ' which keeps the columns but no rows.
                newItem.MasterData = rows.CopyToDataTable
            Else
                newItem.MasterData = MasterData.Clone
            End If
        Else
            ' no linq - copy everything
            newItem.MasterData = MasterData.Copy
        End If
        Return newItem

    End Function

End Class
End Namespace
