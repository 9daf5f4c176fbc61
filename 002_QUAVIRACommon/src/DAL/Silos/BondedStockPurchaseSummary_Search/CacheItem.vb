' A cache entry for this search that holds the four search values and builds the stored-procedure
' parameters from them. ApplyLinq gives each caller a separate copy of the entry, with its rows
' filtered to the requested IDs and its expiry and other details carried over.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockPurchaseSummary_Search

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property DBSearchText As String

        Public Property LocationID As Integer?

        Public Property ProductID As Integer?

        Public Property PurchaseOrderLineID As Integer?

        ''' <summary>
        ''' Builds a new list and new SqlParameter objects on every read, so each consumer gets its
        ''' own instances.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Mirrors SQLParameters, so it always holds four entries.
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

        Public Sub New(DBSearchText As String, LocationID As Integer?, ProductID As Integer?, PurchaseOrderLineID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.LocationID = LocationID
            Me.ProductID = ProductID
            Me.PurchaseOrderLineID = PurchaseOrderLineID
        End Sub

        ''' <summary>
        ''' The arguments are the caller's request values. The result keeps this item's search text
        ''' and settings but reports the requested IDs, e.g. a cached entry with no LocationID
        ''' filtered with LocationID 5 gives LocationID 5 and only matching rows.
        ''' </summary>
        Public Function ApplyLinq(LocationID As Integer?, ProductID As Integer?, PurchaseOrderLineID As Integer?) As CacheItem
            ' The ID values passed here are overwritten just below with the arguments.
            Dim item As New CacheItem(DBSearchText, Me.LocationID, Me.ProductID, Me.PurchaseOrderLineID)
            item.LocationID = LocationID
            item.ProductID = ProductID
            item.PurchaseOrderLineID = PurchaseOrderLineID
            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' A row whose ID column is null does not match a set filter. ToList runs
                    ' the predicate inside this Try, so a filter error is wrapped.
                    filteredData = MasterData.AsEnumerable.Where(Function(row) (Not item.LocationID.HasValue OrElse (item.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = item.LocationID)) AndAlso
                                                                               (Not item.ProductID.HasValue OrElse (item.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = item.ProductID)) AndAlso
                                                                               (Not item.PurchaseOrderLineID.HasValue OrElse (item.PurchaseOrderLineID.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERLINEID) = item.PurchaseOrderLineID))).Select(Function(row) row)
                    filteredData = filteredData.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for BondedStockPurchaseSummary_Search", ex)
                End Try
                ' No matching rows gives a Clone with the same columns and no rows, because
                ' CopyToDataTable throws on an empty sequence.
                If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                    item.MasterData = filteredData.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else
                ' Copy keeps the returned table separate from the cached MasterData.
                item.MasterData = MasterData.Copy
            End If
            Return item
        End Function

    End Class

End Namespace
