' Builds a printable purchase order report for one order ID. The constructor loads five data sets
' from RENNONOR.DataLayer: the order, its lines, the location, its delivery order lines and its
' credit lines. It throws CacheItemException on the first load that fails, or when the order or
' location result is not a single row. GenerateReport then creates a CloudStreetReport over the
' order data and calls the private section builders in a fixed order. Each builder reads the
' shared _report field and the cache items, so they only work after both the constructor and the
' report creation have run.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.Helpers
Imports System.Drawing
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports QUAVIRA.Common.DAL.Silos

Namespace Reports.PurchaseOrder.Custom
Public Class Report
    Implements IReport

#Region "Declarations"

    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it, and every section builder dereferences it, so
    ''' those builders cannot be called before that assignment.
    ''' </summary>
    Dim _report As CloudStreetReport
    Dim _reportTitle As String
    ''' <summary>
    ''' Filled once in the constructor and only read afterwards; the single-row checks there are
    ''' what make the later Rows(0) reads on the order and location data valid.
    ''' </summary>
    Dim _purchaseOrderCacheItem As CacheItem
    Dim _purchaseOrderLine_ListCacheItem As CacheItem
    Dim _locationCacheItem As CacheItem
    Dim _deliveryOrderLine_ListCacheItem As CacheItem
    Dim _purchaseOrderCreditLineCacheItem As CacheItem
    ''' <summary>
    ''' Set through the auto-property's generated backing field _DocumentFileName, because the
    ''' property itself has no setter.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Each load is checked straight after it is made, so the first failure throws and the later
    ''' loads are never attempted. List loads only need Success, and an empty list is accepted.
    ''' </summary>
    Public Sub New(purchaseOrderID As Integer)

        _purchaseOrderCacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(purchaseOrderID)
        If _purchaseOrderCacheItem.Success = False Then Throw New CacheItemException(_purchaseOrderCacheItem)
        ' The extra True argument is passed only for the row-count check, keeping it apart from a
        ' plain failed load.
        If _purchaseOrderCacheItem.IsSingleRow = False Then Throw New CacheItemException(_purchaseOrderCacheItem, True)

        _purchaseOrderLine_ListCacheItem = RENNONOR.DataLayer.PurchaseOrderLine_List.Get(purchaseOrderID)
        If _purchaseOrderLine_ListCacheItem.Success = False Then Throw New CacheItemException(_purchaseOrderLine_ListCacheItem)

        ' Location is fetched without the order ID; the single-row check below backs the header's
        ' read of its first row.
        _locationCacheItem = RENNONOR.DataLayer.Location.Get
        If _locationCacheItem.Success = False Then Throw New CacheItemException(_locationCacheItem)
        If _locationCacheItem.IsSingleRow = False Then Throw New CacheItemException(_locationCacheItem, True)

        _deliveryOrderLine_ListCacheItem = RENNONOR.DataLayer.DeliveryOrderLine_List.Get(purchaseOrderID)
        If _deliveryOrderLine_ListCacheItem.Success = False Then Throw New CacheItemException(_deliveryOrderLine_ListCacheItem)

        ' Credit lines are selected by the order ID in the second argument, with Nothing passed
        ' for the first.
        _purchaseOrderCreditLineCacheItem = RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(Nothing, purchaseOrderID)
        If _purchaseOrderCreditLineCacheItem.Success = False Then Throw New CacheItemException(_purchaseOrderCreditLineCacheItem)

        _reportTitle = "PURCHASE ORDER"
        ' Uses the order number text of the single order row, so "PO123" gives "PurchaseOrder -
        ' PO123". A null value reads as Nothing through Field(Of String) and leaves the name
        ' ending after the dash.
        Me._DocumentFileName = $"PurchaseOrder - {_purchaseOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)}"

    End Sub

#End Region

    ''' <summary>
    ''' Each call builds a new report and replaces any earlier one in _report, and sections appear
    ''' in the order they are added below.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

        _report = New CloudStreetReport(PageTypes.A4_Portrait, _purchaseOrderCacheItem.Data)

        HeaderFooterSection()

        PurchaseOrder_AddressSection()

        PurchaseOrder_SummarySection()

        PurchaseOrderLineGrid()

        DeliveryOrderLineSection()

        ' Only the total depends on delivery lines existing; DeliveryOrderLineSection above is
        ' added whether or not the list is empty.
        If _deliveryOrderLine_ListCacheItem.IsEmpty = False Then

            PurchaseOrder_DeliveryTotalSection()

        End If

        PurchaseOrderCreditLineGrid()

        Return _report

    End Function

#Region "Sections/Grids"

    Private Sub HeaderFooterSection()

        ' The location ID is read as a nullable Integer, so a null database value passes Nothing
        ' instead of throwing a cast error.
        _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _locationCacheItem.Data.Rows(0).Field(Of Integer?)(Location.Fields.LOCATIONID)))
        _report.AddFooterSection(CustomCommon.StandardFooter)

    End Sub

    Private Sub PurchaseOrder_AddressSection()

        ' Both columns bind to address text fields of the same single order row.
        Dim section = New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, , 20, topPadding:=8)

        Dim leftColumn = section.NewColumn(80, 220, , 30)
        Dim rightColumn = section.NewColumn(80, , , 30)

        leftColumn.AddItem("SUPPLIER:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERTOADDRESSTEXT)
        rightColumn.AddItem("DELIVER TO:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERDELIVERYADDRESSTEXT)

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

    Private Sub PurchaseOrder_SummarySection()

        Dim section = New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, , 20, topPadding:=8)
        Dim column1 = section.NewColumn(180, , , 30)

        ' The title item binds no field and passes explicit black and white colours, unlike the
        ' data items below it.
        column1.AddItem("PURCHASE ORDER SUMMARY", , , , , , 1, , , True, , , , Color.Black, Color.White, Color.Black, Color.White)
        column1.AddItem("Purchase Order No:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
        column1.AddItem("Purchase Order Raised By:", DAL.Silos.PurchaseOrder.Fields.PURCHASEBYUSERDISPLAYNAME)
        column1.AddItem("Purchase Order Date:", DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME, , , "{0:dd MMM yyyy}")
        column1.AddItem("Delivery Date:", DAL.Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATE, , , "{0:dd MMM yyyy}")
        ' With an English culture, "{0:###,0.###}" renders 1234.5 as "1,234.5" and 12 as "12", so
        ' trailing zero decimals are dropped.
        column1.AddItem("No Of Cases:", DAL.Silos.PurchaseOrder.Fields.TOTALCASES, , , "{0:###,0.###}")
        column1.AddItem("Equivalent 9L Cases:", DAL.Silos.PurchaseOrder.Fields.TOTALCASEEQUIVALENTS, , , "{0:###,0.###}")
        column1.AddItem("Approx Weight (Kg):", DAL.Silos.PurchaseOrder.Fields.TOTALWEIGHT, , , "{0:###,0.###}")
        column1.AddItem("Stock Type:", DAL.Silos.PurchaseOrder.Fields.STOCKTYPENAME)
        column1.AddItem("Currency:", DAL.Silos.PurchaseOrder.Fields.CURRENCYCODE)
        ' With "{0:###,0.00}", 1234.5 renders as "1,234.50", always showing two decimals.
        column1.AddItem("Order Total Exc. VAT:", DAL.Silos.PurchaseOrder.Fields.TOTALINCCREDITEXCVAT, , , "{0:###,0.00}")
        column1.AddItem("Notes:", DAL.Silos.PurchaseOrder.Fields.SUPPLIERNOTE)

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

    Private Sub PurchaseOrderLineGrid()

        ' One grid row per order line. Only the line price column has Summary_Total, so it is the
        ' only column totalled under the "Total" title.
        Dim section = New GridSection(_report.PageType, _purchaseOrderLine_ListCacheItem.Data, , False, totalTitle:="Total")

        section.AddColumn(PurchaseOrderLine_List.Fields.PRODUCTFULLNAME, titleLine1:="PURCHASE ORDER ITEMS")
        ' vbCrLf splits the column title over two lines to fit the narrow width.
        section.AddColumn(PurchaseOrderLine_List.Fields.BATCHSIZE, titleLine1:=$"Case{vbCrLf}Size", width:=50, format:="{0:n0}")
        section.AddColumn(PurchaseOrderLine_List.Fields.BATCHQTY, titleLine1:="Cases", width:=50, format:="{0:n0}")
        section.AddColumn(PurchaseOrderLine_List.Fields.DISPLAYEXTRAQTY, titleLine1:=$"Extra{vbCrLf}Items", width:=50, format:="{0:n0}")
        ' A blank checkbox column with no bound field sits between the extra items and case price
        ' columns.
        section.AddBlankCheckboxColumn(70)
        section.AddColumn(PurchaseOrderLine_List.Fields.BATCHPRICE, titleLine1:=$"Case{vbCrLf}Price", width:=80, format:="{0:###,0.00}")
        section.AddColumn(PurchaseOrderLine_List.Fields.LINEPRICE, CloudStreet.Reporting.Constants.ColumnSummaryType.Summary_Total, titleLine1:=$"Line Price{vbCrLf}Exc VAT", width:=90, format:="{0:###,0.00}")

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

    Private Sub DeliveryOrderLineSection()

        ' Binds the delivery line list rather than the order row, so it can render more than one
        ' row of data.
        Dim section = New ListSection(_report.PageType, _deliveryOrderLine_ListCacheItem.Data, , 20, True, topPadding:=8)
        Dim column1 = section.NewColumn(140, , , 30)

        column1.AddItem("DELIVERY ITEMS", , , , , , 1, , , True, , , , REPORTSV.ReportBackColour, REPORTSV.ReportForeColour, REPORTSV.ReportBackColour, REPORTSV.ReportForeColour)
        column1.AddItem("Collection Date:", DeliveryOrderLine_List.Fields.COLLECTIONDATE, , , "{0:ddd dd MMM yyyy}")
        column1.AddItem("Collection Location:", DeliveryOrderLine_List.Fields.COLLECTIONLOCATION)
        column1.AddItem("Delivery Date:", DeliveryOrderLine_List.Fields.SCHEDULEDDELIVERYDATE, , , "{0:ddd dd MMM yyyy}")
        column1.AddItem("Delivery Location:", DeliveryOrderLine_List.Fields.DELIVERYLOCATION)
        column1.AddItem("Delivery Service Level:", DeliveryOrderLine_List.Fields.DELIVERYSERVICELEVELNAME)
        column1.AddItem("No of Cases:", DeliveryOrderLine_List.Fields.NOOFCASES, , , "{0:n0}")
        column1.AddItem("No of Pallets:", DeliveryOrderLine_List.Fields.NOOFPALLETS, , , "{0:n0}")
        column1.AddItem("Approx Weight (Kg):", DeliveryOrderLine_List.Fields.APPROXWEIGHT, , , "{0:###,0.###}")
        column1.AddItem("Release Code:", DeliveryOrderLine_List.Fields.RELEASECODE)
        column1.AddItem("Delivery Price:", DeliveryOrderLine_List.Fields.LINEPRICE, , , "{0:###,0.00}")
        column1.AddItem("Reds:", DeliveryOrderLine_List.Fields.REDSEXCVAT, , , "{0:###,0.00}")
        column1.AddItem("Notes:", DeliveryOrderLine_List.Fields.NOTE)

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

    Private Sub PurchaseOrder_DeliveryTotalSection()

        ' The total comes from the order row's TOTALDELIVERYORDERLINE field, not from summing the
        ' delivery lines shown above.
        Dim section = New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, , 20, True, topPadding:=8)
        Dim column1 = section.NewColumn(140, , , 30)

        column1.AddItem("TOTAL:", DAL.Silos.PurchaseOrder.Fields.TOTALDELIVERYORDERLINE, , , "{0:###,0.00}", , 1, , , True, , , , Color.Black, Color.White, Color.Black, Color.White)

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

    Private Sub PurchaseOrderCreditLineGrid()

        ' Added even when there are no credit lines. Only the credit amount column is totalled.
        Dim section = New GridSection(_report.PageType, _purchaseOrderCreditLineCacheItem.Data, AbstractBorderType.BoxWithDoubleHorizontalSpacers, totalTitle:="Total")

        section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITITEMSUMMARYTEXT, titleLine1:="CREDIT ITEMS", wordWrap:=True)
        section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITITEMQTY, titleLine1:="Qty", width:=90, format:="{0:n0}")
        section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITLINEPRICE, CloudStreet.Reporting.Constants.ColumnSummaryType.Summary_Total, titleLine1:="Credit Amount Exc VAT", width:=90, format:="{0:###,0.00}")

        _report.AddSection(section, SpacerType.DoubleLine)

    End Sub

#End Region

End Class
End Namespace
