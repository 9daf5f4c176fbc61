' Builds an A4 landscape grid of purchase order lines for export, filtered by optional order
' number, product, producer and order status. The constructor stores the caller's file name,
' queries DataLayer.PurchaseOrderLine_AnalysisList.Get immediately, and throws CacheItemException
' if the result reports failure. GenerateReport then wraps the cached data in a CloudStreetReport
' before PurchaseOrderLine_AnalysisListGrid adds the single grid. That grid reads the report's
' page type, so the two steps must run in this order.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.PurchaseOrderLine_Analysis.Excel
Public Class Report
    Implements IReport


    Private _report As CloudStreetReport
    Private ReadOnly _purchaseOrderNo As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _producerID As Integer?
    Private ReadOnly _orderStatusID As Integer?

    Private ReadOnly _purchaseOrderLine_AnalysisListCacheItem As CacheItem

    Sub New(
        ByVal documentFileName As String,
        ByVal PurchaseOrderNo As Integer?,
        ByVal ProductID As Integer?,
        ByVal ProducerID As Integer?,
        ByVal OrderStatusID As Integer?
    )

        Me.DocumentFileName = documentFileName
        Me._purchaseOrderNo = PurchaseOrderNo
        Me._productID = ProductID
        Me._producerID = ProducerID
        Me._orderStatusID = OrderStatusID
        ' Get takes order number, product, status and then producer; status and producer are both
        ' Integer?, so swapping them compiles but filters on the wrong field.
        Me._purchaseOrderLine_AnalysisListCacheItem = DataLayer.PurchaseOrderLine_AnalysisList.Get(Me._purchaseOrderNo, Me._productID, Me._orderStatusID, Me._producerID)
        ' Failure is raised here, at construction, so GenerateReport only ever sees data from a
        ' fetch that did not report failure.
        If Me._purchaseOrderLine_AnalysisListCacheItem.Success = False Then Throw New CacheItemException(Me._purchaseOrderLine_AnalysisListCacheItem, False, False)

    End Sub

    ''' <summary>
    ''' Auto-property without a setter, assigned only in the constructor from the caller's value.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' Rebuilt on each call from the data fetched at construction; it must exist before the
        ' grid method reads its PageType.
        Me._report = New CloudStreetReport(PageTypes.A4_Landscape, Me._purchaseOrderLine_AnalysisListCacheItem.Data)
        Me.PurchaseOrderLine_AnalysisListGrid()
        GenerateReport = Me._report
    End Function

    Private Sub PurchaseOrderLine_AnalysisListGrid()
        ' Line Price is the only column below given ColumnSummaryType.Total; all the others use
        ' None.
        With New GridSection(Me._report.PageType, Me._purchaseOrderLine_AnalysisListCacheItem.Data, AbstractBorderType.OuterBorder, False, 8, False, , False, False, "Total")
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERLINENOTEXT, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Line No", , , 60)
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.SUPPLIERNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Supplier", , , 140)
            ' Fixed day/month/year pattern with two-digit day and month whatever the culture; the
            ' time part is not shown.
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.ORDERDATETIME, ColumnType.DateTimeColumn, ColumnSummaryType.None, AlignmentH.Right, "Order Date", , , 90, DataDisplayFormat:="{0:dd/MM/yyyy}")
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.DELIVERYLOCATIONNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Delivery Depot", , , 140)
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.STOCKTYPENAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Stock Type", , , 120)
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.PRODUCTFULLNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product", , , 200)
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.SUPPLIERQUOTENAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Supplier Quote", , , 140)
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHSIZE, ColumnType.DecimalPackSizeColumn, ColumnSummaryType.None, AlignmentH.Center, "Case" & vbCrLf & "Size", , , 60, DataDisplayFormat:="{0:n0}")
            ' Has an empty header, so this column shows only the currency code values.
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.CURRENCYCODE, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Right, "", , , 50)
            ' Four fixed decimals with grouping, e.g. 1234.5 shows as 1,234.5000.
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHPRICE, ColumnType.DecimalMoneyColumn, ColumnSummaryType.None, AlignmentH.Center, "Case" & vbCrLf & "Price", , , 90, DataDisplayFormat:="{0:###,0.0000}")
            ' Up to three decimals with trailing zeros dropped, e.g. 12.5 shows as 12.5 and 12
            ' shows as 12.
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHQTY, ColumnType.DecimalPackSizeColumn, ColumnSummaryType.None, AlignmentH.Center, "Case" & vbCrLf & "Qty", , , 60, DataDisplayFormat:="{0:###,0.###}")
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.EXTRAQTY, ColumnType.DecimalPackSizeColumn, ColumnSummaryType.None, AlignmentH.Center, "Extra" & vbCrLf & "Qty", , , 60, DataDisplayFormat:="{0:###,0.###}")
            ' Two fixed decimals with grouping, e.g. 1234.5 shows as 1,234.50.
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.LINEPRICE, ColumnType.DecimalMoneyColumn, ColumnSummaryType.Total, AlignmentH.Center, "Line" & vbCrLf & "Price", , , 90, DataDisplayFormat:="{0:###,0.00}")
            .AddColumn(PurchaseOrderLine_AnalysisList.Fields.ORDERSTATUSNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Order Status", , , 120)
            Me._report.AddSection(.Self, SpacerType.None)
        End With
    End Sub

End Class
End Namespace
