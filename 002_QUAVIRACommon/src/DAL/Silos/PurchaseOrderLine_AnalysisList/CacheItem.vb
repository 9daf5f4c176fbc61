' Carries one analysis list request: its four nullable filters, the matching stored procedure
' parameters and the rows loaded for it. API.Get stores loaded items in its cache and calls
' ApplyLinq on the chosen one. ApplyLinq copies that item's metadata into a new item that carries
' the caller's filters and a table holding only the rows those filters admit.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrderLine_AnalysisList
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property PurchaseOrderNo As Integer?
    Public Property ProductID As Integer?
    Public Property OrderStatusID As Integer?
    Public Property ProducerID As Integer?

    ''' <summary>
    ''' Builds a fresh list of four Int input parameters on every read, named after the properties
    ''' and taking their current values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("OrderStatusID", SqlDbType.Int, ParameterDirection.Input, OrderStatusID))
            parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Holds the same four parameters as SQLParameters, built anew on each read.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.AddRange(Me.SQLParameters)

            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(PurchaseOrderNo as Integer?,ProductID as Integer?,OrderStatusID as Integer?,ProducerID as Integer?)
        Me.PurchaseOrderNo = PurchaseOrderNo
        Me.ProductID = ProductID
        Me.OrderStatusID = OrderStatusID
        Me.ProducerID = ProducerID
    End Sub

    ''' <summary>
    ''' Returns a new item rather than changing this one, so the cached table stays intact for later
    ''' requests.
    ''' </summary>
    Public Function ApplyLinq(PurchaseOrderNo as Integer?,ProductID as Integer?,OrderStatusID as Integer?,ProducerID as Integer?) As CacheItem
        ' The filters passed in replace those copied from this item, so the result describes the
        ' request; QueryTimeout, MaxRows and Parameters are not copied.
        Dim cacheLinq As New CacheItem(Me.PurchaseOrderNo, Me.ProductID, Me.OrderStatusID, Me.ProducerID)
        cacheLinq.PurchaseOrderNo = PurchaseOrderNo
        cacheLinq.ProductID = ProductID
        cacheLinq.OrderStatusID = OrderStatusID
        cacheLinq.ProducerID = ProducerID
        cacheLinq.CacheItemID = Me.CacheItemID
        cacheLinq.CacheExpiryMins = Me.CacheExpiryMins
        cacheLinq.ExpiryDateTime = Me.ExpiryDateTime
        cacheLinq.ProcName = Me.ProcName
        cacheLinq.RootName = Me.RootName
        cacheLinq.RootDisplayName = Me.RootDisplayName
        cacheLinq.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            ' For example, with PurchaseOrderNo 10 and ProductID 5 requested and the other two
            ' Nothing, only rows whose PURCHASEORDERNO is 10 and PRODUCTID is 5 are kept.
            Dim linqQuery As IEnumerable(Of DataRow)

            Try
                ' A Nothing filter matches every row. A row whose filtered column is null compares
                ' as Nothing and is excluded. ToList runs the query inside this Try.
                linqQuery = From row In Me.MasterData
                             Where (If(cacheLinq.PurchaseOrderNo Is Nothing, True, If(row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = cacheLinq.PurchaseOrderNo, True, False))) _
                                   AndAlso (If(cacheLinq.ProductID Is Nothing, True, If(row.Field(Of Integer?)(Fields.PRODUCTID) = cacheLinq.ProductID, True, False))) _
                                   AndAlso (If(cacheLinq.OrderStatusID Is Nothing, True, If(row.Field(Of Integer?)(Fields.ORDERSTATUSID) = cacheLinq.OrderStatusID, True, False))) _
                                   AndAlso (If(cacheLinq.ProducerID Is Nothing, True, If(row.Field(Of Integer?)(Fields.PRODUCERID) = cacheLinq.ProducerID, True, False)))
                             Select row
                linqQuery = linqQuery.ToList()
            Catch ex As Exception
                ' Any failure, such as a missing column, leaves as this wrapped exception and
                ' propagates out of API.Get, which has no handler around ApplyLinq.
                Throw New Exception("Linq filtering exception for PurchaseOrderLine_AnalysisList", ex)
            End Try

                ' CopyToDataTable throws on a sequence with no rows, so an empty result takes
                ' Clone instead, which keeps the columns but no data.
                If linqQuery IsNot Nothing AndAlso linqQuery.Count > 0 Then
                cacheLinq.MasterData = linqQuery.CopyToDataTable
                Else
                    cacheLinq.MasterData = Me.MasterData.Clone
                End If
            Else
                cacheLinq.MasterData = Me.MasterData.Copy
            End If

            Return cacheLinq
    End Function
End Class
End Namespace
