' Describes one cached result for sales order credit lines, keyed by four optional integer IDs,
' and derives narrower results from it in memory. The key properties feed SQLParameters, which
' turns them into integer input parameters, and LinqParameters copies that list. ApplyLinq builds
' a new item that carries this item's cache metadata and a filtered copy of its MasterData,
' leaving this item unchanged.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderCreditLine
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' A key left as Nothing means no filter on that column when ApplyLinq runs.
    ''' </summary>
    Public Property ClientInvoiceSummaryID As Nullable(Of Integer)

    Public Property CreditTypeID As Nullable(Of Integer)

    Public Property SalesOrderCreditLineID As Nullable(Of Integer)

    Public Property SalesOrderID As Nullable(Of Integer)


    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' A new list is built on every read, in property order, so a caller can change the
            ' returned list without affecting the item.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceSummaryID))
            parameters.Add(ParameterHelper.CreateParameter("CreditTypeID", SqlDbType.Int, ParameterDirection.Input, CreditTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderCreditLineID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves all four keys Nothing, which in ApplyLinq matches every row.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal ClientInvoiceSummaryID As Nullable(Of Integer), ByVal CreditTypeID As Nullable(Of Integer), ByVal SalesOrderCreditLineID As Nullable(Of Integer), ByVal SalesOrderID As Nullable(Of Integer))
        Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
        Me.CreditTypeID = CreditTypeID
        Me.SalesOrderCreditLineID = SalesOrderCreditLineID
        Me.SalesOrderID = SalesOrderID
    End Sub

    Public Function ApplyLinq(ByVal ClientInvoiceSummaryID As Nullable(Of Integer), ByVal CreditTypeID As Nullable(Of Integer), ByVal SalesOrderCreditLineID As Nullable(Of Integer), ByVal SalesOrderID As Nullable(Of Integer)) As CacheItem
        ' The constructor values copied here are overwritten by the arguments just below, so the
        ' result's keys are the arguments, not this item's keys.
        Dim RetCacheItem As New CacheItem(Me.ClientInvoiceSummaryID, Me.CreditTypeID, Me.SalesOrderCreditLineID, Me.SalesOrderID)

        RetCacheItem.ClientInvoiceSummaryID = ClientInvoiceSummaryID
        RetCacheItem.CreditTypeID = CreditTypeID
        RetCacheItem.SalesOrderCreditLineID = SalesOrderCreditLineID
        RetCacheItem.SalesOrderID = SalesOrderID

        ' Base-class cache metadata is copied so the filtered item keeps this item's ID, expiry
        ' settings, procedure name and root names.
        RetCacheItem.CacheItemID = CacheItemID
        RetCacheItem.CacheExpiryMins = CacheExpiryMins
        RetCacheItem.ExpiryDateTime = ExpiryDateTime
        RetCacheItem.ProcName = ProcName
        RetCacheItem.RootName = RootName
        RetCacheItem.RootDisplayName = RootDisplayName
        RetCacheItem.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim query As IEnumerable(Of DataRow)
            Try
                ' A Nothing argument passes every row; a given one keeps only rows whose column
                ' equals it, and comparing a null column gives Nothing, so such rows are dropped.
                ' For example, ApplyLinq(Nothing, 3, Nothing, 120) keeps only rows with
                ' CREDITTYPEID 3 and SALESORDERID 120.
                query = From row In MasterData _
                        Where _
                        (RetCacheItem.ClientInvoiceSummaryID Is Nothing OrElse (Not RetCacheItem.ClientInvoiceSummaryID Is Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CLIENTINVOICESUMMARYID) = RetCacheItem.ClientInvoiceSummaryID)) AndAlso _
                        (RetCacheItem.CreditTypeID Is Nothing OrElse (Not RetCacheItem.CreditTypeID Is Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CREDITTYPEID) = RetCacheItem.CreditTypeID)) AndAlso _
                        (RetCacheItem.SalesOrderCreditLineID Is Nothing OrElse (Not RetCacheItem.SalesOrderCreditLineID Is Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.SALESORDERCREDITLINEID) = RetCacheItem.SalesOrderCreditLineID)) AndAlso _
                        (RetCacheItem.SalesOrderID Is Nothing OrElse (Not RetCacheItem.SalesOrderID Is Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.SALESORDERID) = RetCacheItem.SalesOrderID))
                        Select row
                ' ToList forces the query to run inside the Try, so a missing column or bad cast
                ' is wrapped here rather than surfacing later, when the rows are enumerated.
                query = query.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderCreditLine", ex)
            End Try

            If Not query Is Nothing AndAlso query.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so when there are no matches the
                ' result is a Clone instead: the same columns with no rows.
                RetCacheItem.MasterData = query.CopyToDataTable
            Else
                RetCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, giving the new item its own table.
            RetCacheItem.MasterData = MasterData.Copy
        End If

        Return RetCacheItem
    End Function

End Class
End Namespace
