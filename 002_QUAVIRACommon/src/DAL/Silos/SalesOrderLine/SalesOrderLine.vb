' Supports cached reads of sales order line data with three pieces: a routine that empties related
' caches, a cache entry keyed by sales order id, line id and a quantity flag, and a set of
' column-name constants. ExpireDeleteRelatedCache clears the cached lists of many data-layer
' classes in one call, so later reads cannot be served from results held before the change.
' CacheItem turns its three filter values into SQL parameters, and ApplyLinq derives a new entry
' by filtering the rows already in MasterData in memory instead of querying again. The filter
' reads its columns through the names held in Fields.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.SalesOrderLine

    Public Class CacheExpiry
        ''' <summary>
        ''' Each listed CacheItemList is emptied outright, not just the entries for one sales order.
        ''' Any cache left off this list keeps its contents and can return stale rows after the
        ''' change.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()

        End Sub

    End Class

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' One cached result set for sales order lines, identified by the three filter values below
    ''' plus the expiry and procedure details inherited from Framework.CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing here means no filter on sales order when ApplyLinq selects rows.
        ''' </summary>
        Public Property SalesOrderID As Integer?
        Public Property SalesOrderLineID As Integer?
        ''' <summary>
        ''' Only True narrows rows in ApplyLinq, so False matches rows with either flag value.
        ''' </summary>
        Public Property HasRequestedOrItemQty As Boolean

        ''' <summary>
        ''' Each read builds a new list holding all three parameters, including any whose value is
        ''' Nothing; how Nothing is sent is left to ParameterHelper.CreateParameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("HasRequestedOrItemQty", SqlDbType.Bit, ParameterDirection.Input, HasRequestedOrItemQty))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same parameter objects as SQLParameters, so it always has
        ''' three entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Sets the three filter values only; MasterData and the cache metadata are left for the
        ''' caller or ApplyLinq to fill.
        ''' </summary>
        Public Sub New(SalesOrderID As Integer?, SalesOrderLineID As Integer?, HasRequestedOrItemQty As Boolean)

            MyBase.New()

            Me.SalesOrderID = SalesOrderID
            Me.SalesOrderLineID = SalesOrderLineID
            Me.HasRequestedOrItemQty = HasRequestedOrItemQty

        End Sub

        ''' <summary>
        ''' Returns a new entry carrying the given filter values and this entry's cache metadata,
        ''' with MasterData reduced to the matching rows. Example: SalesOrderID 5, SalesOrderLineID
        ''' Nothing and the flag False keep every row whose SALESORDERID is 5, for any line and any
        ''' flag value. This entry's own MasterData is not changed.
        ''' </summary>
        Public Function ApplyLinq(SalesOrderID As Integer?, SalesOrderLineID As Integer?, HasRequestedOrItemQty As Boolean) As CacheItem

            Dim clonedClass As New CacheItem(Me.SalesOrderID, Me.SalesOrderLineID, Me.HasRequestedOrItemQty)

            ' Set new object properties from LINQ parameters
            clonedClass.SalesOrderID = SalesOrderID
            clonedClass.SalesOrderLineID = SalesOrderLineID
            clonedClass.HasRequestedOrItemQty = HasRequestedOrItemQty

            ' Set new object properties from CacheItem
            clonedClass.CacheItemID = CacheItemID
            ' Expiry and procedure details are carried over so the filtered entry expires and
            ' reports like the entry it was cut from.
            clonedClass.CacheExpiryMins = CacheExpiryMins
            clonedClass.ExpiryDateTime = ExpiryDateTime
            clonedClass.ProcName = ProcName
            clonedClass.RootName = RootName
            clonedClass.RootDisplayName = RootDisplayName
            clonedClass.IsMaxRows = IsMaxRows

            ' Apply data filtering if we have matched parameters
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Apply linq based filtering
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' Each condition yields True when its filter is unset, so unset filters match
                    ' every row. When a filter is set, a row whose column is null compares as
                    ' Nothing and is not kept. The flag column is read as a non-nullable Boolean,
                    ' so a DBNull there throws and is wrapped below.
                    filteredData = (From row In MasterData
                                               Where If(clonedClass.SalesOrderID.HasValue, If(Not clonedClass.SalesOrderID.HasValue, False, row.Field(Of Integer?)(Fields.SALESORDERID) = clonedClass.SalesOrderID), True) _
                                               AndAlso If(clonedClass.SalesOrderLineID.HasValue, If(Not clonedClass.SalesOrderLineID.HasValue, False, row.Field(Of Integer?)(Fields.SALESORDERLINEID) = clonedClass.SalesOrderLineID), True) _
                                               AndAlso If(clonedClass.HasRequestedOrItemQty, If(Not clonedClass.HasRequestedOrItemQty, False, row.Field(Of Boolean)(Fields.HASREQUESTEDORITEMQTY) = clonedClass.HasRequestedOrItemQty), True)
                                               Select row)
                    ' ToList runs the query inside the Try, so a missing column or bad cast is
                    ' wrapped here; without it the deferred query would run later, at Count,
                    ' outside this handler.
                    filteredData = filteredData.ToList()
                Catch ex As Exception
                    ' The original error is kept as the inner exception for diagnosis.
                    Throw New Exception("Linq filtering exception for SalesOrderLine", ex)
                End Try
                ' Set Output Data
                If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why the row count is
                    ' checked first.
                    clonedClass.MasterData = filteredData.CopyToDataTable()
                Else
                    ' Clone copies the columns without any rows, so a filter that matches nothing
                    ' still returns a table with the full schema.
                    clonedClass.MasterData = MasterData.Clone()
                End If
            Else
                ' Copy duplicates both schema and rows, so the new entry never shares a DataTable
                ' with this one.
                clonedClass.MasterData = MasterData.Copy()
            End If

            Return clonedClass

        End Function


    End Class
#Disable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Column names used as keys when reading DataRow values from MasterData; each value equals its
    ''' own field name.
    ''' </summary>
    Public Module Fields

        Public BATCHQTY As String = "BATCHQTY"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public BROKINGITEMPRICE As String = "BROKINGITEMPRICE"
        Public BROKINGLINEPRICE As String = "BROKINGLINEPRICE"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTPRICEID As String = "CLIENTPRICEID"
        Public CLIENTTYPEID As String = "CLIENTTYPEID"
        Public DEFAULTDISPATCHSTOCKLOCATIONID As String = "DEFAULTDISPATCHSTOCKLOCATIONID"
        Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
        Public DELIVERYROTATIONNO As String = "DELIVERYROTATIONNO"
        Public DISCPERCENT As String = "DISCPERCENT"
        Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
        Public DISPATCHLOCATIONNAME As String = "DISPATCHLOCATIONNAME"
        Public DISPATCHROTATIONNO As String = "DISPATCHROTATIONNO"
        Public EXTRAQTY As String = "EXTRAQTY"
        Public ISCANCELLED As String = "ISCANCELLED"
        Public ISCONFIRMED As String = "ISCONFIRMED"
        Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
        Public ITEMLISTPRICE As String = "ITEMLISTPRICE"
        Public ITEMPRICE As String = "ITEMPRICE"
        Public ITEMQTY As String = "ITEMQTY"
        Public LINEPRICE As String = "LINEPRICE"
        Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
        Public LINEPRICEINCVAT As String = "LINEPRICEINCVAT"
        Public LINEPRICEVAT As String = "LINEPRICEVAT"
        Public MAGICNO As String = "MAGICNO"
        Public MARGINFLOORPERCENT As String = "MARGINFLOORPERCENT"
        Public MARGINPERCENT As String = "MARGINPERCENT"
        Public NOTES As String = "NOTES"
        Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
        Public PRICEHASVAT As String = "PRICEHASVAT"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public RELATEDPURCHASEORDERLINEID As String = "RELATEDPURCHASEORDERLINEID"
        ''' <summary>
        ''' Read by ApplyLinq as a nullable integer when a sales order filter is set.
        ''' </summary>
        Public SALESORDERID As String = "SALESORDERID"
        ''' <summary>
        ''' Read by ApplyLinq as a nullable integer when a line filter is set.
        ''' </summary>
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SUBTITLETEXT As String = "SUBTITLETEXT"
        Public VATRATE As String = "VATRATE"
        Public VOUCHERNO As String = "VOUCHERNO"

        Public REQUESTEDQTY As String = "REQUESTEDQTY"
        ''' <summary>
        ''' Read by ApplyLinq as a non-nullable Boolean, and only when the flag filter is True.
        ''' </summary>
        Public HASREQUESTEDORITEMQTY As String = "HASREQUESTEDORITEMQTY"
        Public PRODUCTTEXT As String = "PRODUCTTEXT"

        Public WOOCOMMERCEID As String = "WOOCOMMERCEID"
        Public WOOCOMMERCEVOUCHERNO As String = "WOOCOMMERCEVOUCHERNO"

        Public ISWEBSHOPSALELOCATION As String = "ISWEBSHOPSALELOCATION"
        Public ISDUTYPAIDDISPATCHFROMBOND As String = "ISDUTYPAIDDISPATCHFROMBOND"
        Public ISDISPATCHTILBURYDUTYPAID As String = "ISDISPATCHTILBURYDUTYPAID"

        Public CASEPRICEEXCVAT As String = "CASEPRICEEXCVAT"
        Public SALEBYUSERDISPLAYNAME As String = "SALEBYUSERDISPLAYNAME"

    End Module

End Namespace
