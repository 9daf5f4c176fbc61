' Holds one sales order line list request together with its loaded rows, extending the framework
' CacheItem. The constructor sets the nine filter properties. SQLParameters turns them into stored
' procedure parameters, and the API compares them field by field when searching its cache.
' ApplyLinq takes a cached entry and returns a new item carrying the caller's filters, the entry's
' cache metadata and a fresh table of matching rows, so filtering never alters the cached table.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_List
Public Class CacheItem

    Inherits Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property ClientInvoiceSummaryID As Integer?
    Public Property DeliveryLocationID As Integer?
    Public Property DispatchLocationID As Integer?
    Public Property HasItemQty As Boolean
    Public Property IsDispatchCheckOut As Boolean
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderNo As Integer?
    Public Property FilterSaleLocationID As Integer?


    ''' <summary>
    ''' Leaves every ID Nothing and both flags False.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ClientID As Integer?,
                 ClientInvoiceSummaryID As Integer?,
                 DeliveryLocationID As Integer?,
                 DispatchLocationID As Integer?,
                 HasItemQty As Boolean,
                 IsDispatchCheckOut As Boolean,
                 SalesOrderID As Integer?,
                 SalesOrderNo As Integer?,
                 FilterSaleLocationID As Integer?)

        Me.ClientID = ClientID
        Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
        Me.DeliveryLocationID = DeliveryLocationID
        Me.DispatchLocationID = DispatchLocationID
        Me.HasItemQty = HasItemQty
        Me.IsDispatchCheckOut = IsDispatchCheckOut
        Me.SalesOrderID = SalesOrderID
        Me.SalesOrderNo = SalesOrderNo
        Me.FilterSaleLocationID = FilterSaleLocationID

    End Sub


    ''' <summary>
    ''' Builds a new list on every read, so each caller gets its own list of nine input parameters
    ''' in a fixed order.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceSummaryID))
            parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
            parameters.Add(ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
            parameters.Add(ParameterHelper.CreateParameter("HasItemQty", SqlDbType.Bit, ParameterDirection.Input, HasItemQty))
            parameters.Add(ParameterHelper.CreateParameter("IsDispatchCheckOut", SqlDbType.Bit, ParameterDirection.Input, IsDispatchCheckOut))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))
            parameters.Add(ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Holds the same nine parameters as SQLParameters in a new list. ApplyLinq only checks that it
    ''' is non-empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Apply Linq filtering
    ''' </summary>
    Public Overloads Function ApplyLinq(ClientID As Integer?,
                                       ClientInvoiceSummaryID As Integer?,
                                       DeliveryLocationID As Integer?,
                                       DispatchLocationID As Integer?,
                                       HasItemQty As Boolean,
                                       IsDispatchCheckOut As Boolean,
                                       SalesOrderID As Integer?,
                                       SalesOrderNo As Integer?) As CacheItem

        ' Seeded from this entry, then the request values overwrite eight filters below, so only
        ' FilterSaleLocationID keeps the entry's value.
        Dim cacheItem As New CacheItem(
                        Me.ClientID,
                        Me.ClientInvoiceSummaryID,
                        Me.DeliveryLocationID,
                        Me.DispatchLocationID,
                        Me.HasItemQty,
                        Me.IsDispatchCheckOut,
                        Me.SalesOrderID,
                        Me.SalesOrderNo,
                        FilterSaleLocationID)

        cacheItem.ClientID = ClientID
        cacheItem.ClientInvoiceSummaryID = ClientInvoiceSummaryID
        cacheItem.DeliveryLocationID = DeliveryLocationID
        cacheItem.DispatchLocationID = DispatchLocationID
        cacheItem.HasItemQty = HasItemQty
        cacheItem.IsDispatchCheckOut = IsDispatchCheckOut
        cacheItem.SalesOrderID = SalesOrderID
        cacheItem.SalesOrderNo = SalesOrderNo

        ' Cache metadata is copied so the result reports the same ID, expiry and truncation state
        ' as the entry it came from.
        cacheItem.CacheItemID = Me.CacheItemID
        cacheItem.CacheExpiryMins = Me.CacheExpiryMins
        cacheItem.ExpiryDateTime = Me.ExpiryDateTime
        cacheItem.ProcName = Me.ProcName
        cacheItem.RootName = Me.RootName
        cacheItem.RootDisplayName = Me.RootDisplayName
        cacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim results As IEnumerable(Of DataRow)
            ' ToList runs the query inside the Try. A null or False request value leaves that
            ' field unfiltered.
            Try
                'Filter using Linq
                results = From row In Me.MasterData
                Where (If(cacheitem.ClientID Is Nothing, True, If(cacheitem.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = cacheitem.ClientID))) _
                            AndAlso (If(cacheitem.ClientInvoiceSummaryID Is Nothing, True, If(cacheitem.ClientInvoiceSummaryID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTINVOICESUMMARYID) = cacheitem.ClientInvoiceSummaryID))) _
                            AndAlso (If(cacheitem.DeliveryLocationID Is Nothing, True, If(cacheitem.DeliveryLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.DELIVERYLOCATIONID) = cacheitem.DeliveryLocationID))) _
                            AndAlso (If(cacheitem.DispatchLocationID Is Nothing, True, If(cacheitem.DispatchLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.DISPATCHLOCATIONID) = cacheitem.DispatchLocationID))) _
                            AndAlso (If(cacheitem.HasItemQty = False, True, If(cacheitem.HasItemQty = False, False, row.Field(Of Boolean)(Fields.HASITEMQTY) = cacheitem.HasItemQty))) _
                            AndAlso (If(cacheitem.IsDispatchCheckOut = False, True, If(cacheitem.IsDispatchCheckOut = False, False, row.Field(Of Boolean)(Fields.ISDISPATCHCHECKOUT) = cacheitem.IsDispatchCheckOut))) _
                            AndAlso (If(cacheitem.SalesOrderID Is Nothing, True, If(cacheitem.SalesOrderID Is Nothing, False, row.Field(Of Integer?)(Fields.SALESORDERID) = cacheitem.SalesOrderID))) _
                            AndAlso (If(cacheitem.SalesOrderNo Is Nothing, True, If(cacheitem.SalesOrderNo Is Nothing, False, row.Field(Of Integer?)(Fields.SALESORDERNO) = cacheitem.SalesOrderNo))) _
                            Select row
                ' The query tests rows against cacheItem, the new item, which now holds the
                ' request values rather than the entry's. Example: ClientID 3 with HasItemQty True
                ' keeps only rows whose CLIENTID is 3 and HASITEMQTY is True.
                results = results.ToList()
            Catch ex As Exception
                ' Any error from the query, such as a missing column or a failed cast in Field, is
                ' rethrown with the list name and the original error kept as InnerException.
                Throw New Exception($"Linq filtering exception for SalesOrderLine_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, a Clone gives
            ' the caller the same columns with no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                cacheItem.MasterData = results.CopyToDataTable
            Else
                cacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so even unfiltered data reaches the caller in
            ' a table separate from the cached one.
            cacheItem.MasterData = Me.MasterData.Copy
        End If

        Return cacheItem


    End Function

End Class
End Namespace
