' Builds a landscape A4 purchase order listing with the CloudStreet reporting library. The
' constructor stores the filter values and fetches the list at once through
' RENNONOR.DataLayer.PurchaseOrder_List.Get, throwing CacheItemException if the fetch fails, so a
' Report object exists only with data already loaded. GenerateReport then wraps that data in a new
' CloudStreetReport and calls PurchaseOrder_ListGrid, which adds a single fourteen-column grid
' section. The _report field is shared state: GenerateReport assigns it, and the grid method reads
' it, so the grid method depends on that assignment happening first.
#Region " Imports "

Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

#End Region

Namespace Reports.PurchaseOrder.Excel

    ''' <summary>
    ''' Meets the reporting library's IReport contract through the DocumentFileName property and the
    ''' GenerateReport function.
    ''' </summary>
    Public Class Report : Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Declarations"

        ''' <summary>
        ''' Stays Nothing until GenerateReport runs, and each call replaces it with a new report.
        ''' </summary>
        Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
        Private ReadOnly _purchaseOrderNo As Integer?
        Private ReadOnly _deliveryLocationID As Integer?
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _currencyID As Integer?
        Private ReadOnly _purchaseByUID As Integer?
        Private ReadOnly _filterStockTypeID As Integer?
        Private ReadOnly _filterOrderStatusID As Integer?
        Private ReadOnly _isDeliveryCheckIn As Boolean
        Private ReadOnly _relatedPurchaseOrderNo As Integer?
        Private ReadOnly _relatedPurchaseOrderLineID As Integer?
        Private ReadOnly _relatedSalesOrderNo As Integer?
        Private ReadOnly _orderFromDate As Date?
        Private ReadOnly _orderToDate As Date?
        Private ReadOnly _deliveryFromDate As Date?
        Private ReadOnly _deliveryToDate As Date?

        ''' <summary>
        ''' Its Data is the data source for both the report and its grid section, so both show the
        ''' same rows.
        ''' </summary>
        Private ReadOnly _purchaseOrder_ListCacheItem As CacheItem
        ''' <summary>
        ''' The file name is fixed and does not reflect the filters used.
        ''' </summary>
        Public ReadOnly Property DocumentFileName() As String = "Purchase Order Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
#End Region

#Region "Constructor"

        Public Sub New(ByVal PurchaseOrderNo As Integer?,
                       ByVal DeliveryLocationID As Integer?,
                       ByVal SupplierID As Integer?,
                       ByVal CurrencyID As Integer?,
                       ByVal PurchaseByUID As Integer?,
                       ByVal FilterStockTypeID As Integer?,
                       ByVal FilterOrderStatusID As Integer?,
                       ByVal IsDeliveryCheckIn As Boolean,
                       ByVal RelatedPurchaseOrderNo As Integer?,
                       ByVal RelatedPurchaseOrderLineID As Integer?,
                       ByVal RelatedSalesOrderNo As Integer?,
                       ByVal OrderFromDate As Date?,
                       ByVal OrderToDate As Date?,
                       ByVal DeliveryFromDate As Date?,
                       ByVal DeliveryToDate As Date?)

            _purchaseOrderNo = PurchaseOrderNo
            _deliveryLocationID = DeliveryLocationID
            _supplierID = SupplierID
            _currencyID = CurrencyID
            _purchaseByUID = PurchaseByUID
            _filterStockTypeID = FilterStockTypeID
            _filterOrderStatusID = FilterOrderStatusID
            _isDeliveryCheckIn = IsDeliveryCheckIn
            _relatedPurchaseOrderNo = RelatedPurchaseOrderNo
            _relatedPurchaseOrderLineID = RelatedPurchaseOrderLineID
            _relatedSalesOrderNo = RelatedSalesOrderNo
            _orderFromDate = OrderFromDate
            _orderToDate = OrderToDate
            _deliveryFromDate = DeliveryFromDate
            _deliveryToDate = DeliveryToDate

            ' The arguments follow Get's own order, not the constructor's: delivery dates come
            ' first, then order dates, currency, location and so on. Any change to the constructor
            ' signature must keep this call's order in line with Get.
            _purchaseOrder_ListCacheItem = RENNONOR.DataLayer.PurchaseOrder_List.Get(_deliveryFromDate, _deliveryToDate, _orderFromDate, _orderToDate, _currencyID, _deliveryLocationID, _purchaseByUID, _purchaseOrderNo, _supplierID, _filterOrderStatusID, _relatedSalesOrderNo, _relatedPurchaseOrderNo, _relatedPurchaseOrderLineID, _filterStockTypeID, _isDeliveryCheckIn)
            ' Throwing here makes a failed fetch surface when the report is constructed, not later
            ' when it is generated.
            If Not _purchaseOrder_ListCacheItem.Success Then Throw New CacheItemException(_purchaseOrder_ListCacheItem, False, False)

        End Sub

#End Region

#Region "Report Generation Functions"

        Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            ' The page type set here is read back by the grid section below through
            ' _report.PageType.
            _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _purchaseOrder_ListCacheItem.Data)

            ' This must come after _report is assigned, because the grid method reads
            ' _report.PageType and calls _report.AddSection.
            PurchaseOrder_ListGrid()

            Return _report

        End Function

        Private Sub PurchaseOrder_ListGrid()

            ' Row separators are the only borders drawn, and the section is laid out for the same
            ' page type as the report.
            Dim section As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _purchaseOrder_ListCacheItem.Data, CloudStreet.Reporting.Constants.AbstractBorderType.RowSeparators, , 8)
            ' Column widths sum to 1330 across all fourteen columns, in whatever unit AddColumn
            ' uses, so a widened column may need another to shrink.
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.PURCHASEORDERNOTEXT, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Order No", , , 70)
            ' vbNewLine splits the header over two lines. The format shows a two-digit day, a
            ' short month name and a four-digit year, while the two columns below also add 24-hour
            ' time.
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.SCHEDULEDDELIVERYDATE, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Scheduled" & vbNewLine & "Delivery", , , 90, , , "{0:dd MMM yyyy}")
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.ORDERDATETIME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Order" & vbNewLine & "Date", , , 140, , , "{0:dd MMM yyyy HH:mm}")
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.CONFIRMEDDATETIME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Confirmed" & vbNewLine & "Date", , , 140, , , "{0:dd MMM yyyy HH:mm}")
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.PURCHASEBYUSERINITIALS, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Purchase By", , , 70)
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.STOCKTYPENAME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Stock Type", , , 90)
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.DELIVERYLOCATIONNAME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Delivery Depot", , , 140)
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.SUPPLIERNAME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Supplier", , , 120)
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.ORDERSTATUSNAME, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , , "Status", , , 70)
            ' The boolean check-in field is shown as a YesNo value under the header text given
            ' here.
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.ISDELIVERYCHECKIN, CloudStreet.Reporting.Constants.ColumnType.YesNo, , CloudStreet.Reporting.Constants.AlignmentH.Centre, "Awaiting" & vbNewLine & "Delivery?", , , 60)
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.CURRENCYCODE, CloudStreet.Reporting.Constants.ColumnType.TextNoWrap, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Currency", , , 70)
            ' This is the only column with a Sum summary, so it alone gets a total. The format
            ' groups thousands and keeps two decimals, so 1234.5 shows as "1,234.50" and 0 as
            ' "0.00".
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.TOTALINCCREDITEXCVAT, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Total" & vbNewLine & "Inc Credit", , , 90, , , "{0:###,0.00}")
            ' This column has no summary, so unallocated amounts are not totalled.
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.TOTALUNALLOCATEDAMT, CloudStreet.Reporting.Constants.ColumnType.Decimal, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Unallocated" & vbNewLine & "Amt", , , 90, , , "{0:###,0.00}")
            ' "{0:f0}" prints the number with no decimals and no thousands grouping, so 12345
            ' shows as "12345".
            section.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.RELATEDSALESORDERNO, CloudStreet.Reporting.Constants.ColumnType.Decimal, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Related Sales" & vbNewLine & "Order No", , , 90, , , "{0:f0}")

            ' Adds the grid to the report with bottom spacing, as the report's last step before
            ' GenerateReport returns it.
            _report.AddSection(section, CloudStreet.Reporting.Constants.SpacerType.Bottom)

        End Sub

#End Region

    End Class

End Namespace
