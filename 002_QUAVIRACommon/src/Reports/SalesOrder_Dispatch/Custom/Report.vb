' Builds a printable A4 portrait dispatch note for one sales order. The constructor loads the
' order row and its lines through the data layer, and stops with an exception if either load fails
' or the order query does not return exactly one row. It also takes the report title and the file
' name from the order number text. GenerateReport then creates the report over the order data and
' adds the sections in a fixed order: header and footer, order details, line-item grid with a
' quantity total, promotion text and a signature block. Every private section builder writes into
' the shared _report field, so they only work after GenerateReport has assigned it.
Imports System.Data
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Reports.SalesOrder_Dispatch.Custom
Public Class Report
    Implements IReport

#Region " INTERFACE IMPLEMENTATION (IReport) "

    ''' <summary>
    ''' This stays Nothing until GenerateReport assigns it. Each section method dereferences it, so
    ''' none of them may be called earlier.
    ''' </summary>
    Private _report As CloudStreetReport
    Private ReadOnly _reportTitle As String
    Private ReadOnly _salesOrderCacheItem As DAL.Framework.CacheItem
    Private ReadOnly _salesOrderLineCacheItem As DAL.Framework.CacheItem

    Private ReadOnly _clientTypeCacheItem As DAL.Framework.CacheItem
    ''' <summary>
    ''' This is read once from the order row. The same value goes to both the header and the footer
    ''' builders, so they always agree on which location variant to render.
    ''' </summary>
    Private ReadOnly _isWWAgencySaleLocation As Boolean

    ''' <summary>
    ''' Returns the Filename to be used when rendering the report as a document.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    ''' <summary>
    ''' Accepts a SalesOrderID, used to pull the relevant data.
    ''' </summary>
    ''' <param name="salesOrderID">SalesOrderID</param>
    Public Sub New(salesOrderID As Integer)
        ' The order must load successfully and return exactly one row. The two checks raise
        ' CacheItemException with different flags, so a load failure can be told apart from a
        ' wrong row count. Every later Rows(0) read depends on these checks passing.
        _salesOrderCacheItem = Helpers.RENNONOR.DataLayer.SalesOrder_Report.Get(salesOrderID)
        If Not _salesOrderCacheItem.Success Then Throw New Structures.CacheItemException(_salesOrderCacheItem, False, False)
        If Not _salesOrderCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_salesOrderCacheItem, True, False)

        ' Only Success is checked for the lines, so an order with no lines is not rejected here.
        _salesOrderLineCacheItem = Helpers.RENNONOR.DataLayer.SalesOrderLine.Get(salesOrderID, Nothing, True)
        If Not _salesOrderLineCacheItem.Success Then Throw New Structures.CacheItemException(_salesOrderLineCacheItem, False, False)

        Dim salesOrderText As String = _salesOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Report.Fields.SALESORDERNOTEXT)
        ' Field(Of Boolean) cannot return null, so a DBNull in this column throws during
        ' construction.
        _isWWAgencySaleLocation = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.SalesOrder_Report.Fields.ISWWAGENCYSALELOCATION)

        ' The title and the file name share the order number text. For example, "SO123" gives the
        ' title "Dispatch Note - SO123" and the file name "DispatchNote_SO123".
        _reportTitle = $"Dispatch Note - {salesOrderText}"
        ' The read-only auto-property is set through its backing field, which can only be written
        ' here in the constructor.
        _DocumentFileName = $"DispatchNote_{salesOrderText}"
    End Sub

    ''' <summary>
    ''' Primary entry point into the report generation.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' Each call starts a new report over the single order row. The order of the calls below is
        ' the order in which the sections appear on the page.
        _report = New CloudStreetReport(PageTypes.A4_Portrait, _salesOrderCacheItem.Data)

        HeaderFooterSection()
        SaleOrderSection()
        SalesOrderLineGrid()
        PromotionTextSection()
        SignatureTextSection()

        Return _report
    End Function

#End Region

#Region " DOCUMENTS AND SECTIONS "

#Region " GENERAL "

    Private Sub HeaderFooterSection()
        ' The location ID is read as a nullable Integer, so an order without a location passes
        ' Nothing instead of throwing.
        _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _salesOrderCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.SalesOrder_Report.Fields.SALELOCATIONID), _isWWAgencySaleLocation))
        _report.AddFooterSection(CustomCommon.StandardFooter(_isWWAgencySaleLocation))
    End Sub

    Private Sub SaleOrderSection()
        ' This is a single-column label and value list bound to the order row, with inner-line
        ' borders. Each AddItem call pairs a caption with a field of that row.
        Dim section As New ListSection(_report.PageType, _salesOrderCacheItem.Data, Nothing, 20, False, False, 8, BorderType.innerLine, BorderType.innerLine)

        Dim column As ListSectionColumn = section.NewColumn(170, Nothing, 0, 30, Nothing, Nothing, Nothing)
        column.AddItem("Deliver To:", DAL.Silos.SalesOrder_Report.Fields.DELIVERYADDRESSTEXT, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        column.AddItem("Client:", DAL.Silos.SalesOrder_Report.Fields.CLIENTNAME, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        column.AddItem("Client Contact Name:", DAL.Silos.SalesOrder_Report.Fields.ORDERCONTACTNAME, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        column.AddItem("Client Contact Email:", DAL.Silos.SalesOrder_Report.Fields.ORDERCONTACTEMAIL, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        column.AddItem("Client Contact Phone No:", DAL.Silos.SalesOrder_Report.Fields.ORDERCONTACTPHONE, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, True, False, Nothing, Nothing)
        column.AddItem("Client PO Ref:", DAL.Silos.SalesOrder_Report.Fields.CLIENTPOREF, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, True, False, Nothing, Nothing)
        column.AddItem("Invoice No:", DAL.Silos.SalesOrder_Report.Fields.SALESORDERNOTEXT, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        ' The dispatch date is shown as an abbreviated day name, a two-digit day, an abbreviated
        ' month and a four-digit year.
        column.AddItem("Dispatch Date:", DAL.Silos.SalesOrder_Report.Fields.LASTDISPATCHDATETIME, Nothing, Nothing, "{0:ddd dd MMM yyyy}", Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
        column.AddItem("Client Pick List & Dispatch Notes:", DAL.Silos.SalesOrder_Report.Fields.PICKLISTANDDISPATCHNOTES, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, True, False, Nothing, Nothing)
        column.AddItem("Notes:", DAL.Silos.SalesOrder_Report.Fields.PERSONALMSG, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, False, False, Nothing, Nothing, Nothing, Nothing, True, False, Nothing, Nothing)

        _report.AddSection(section, SpacerType.SpacerWithLine)
    End Sub

    Private Sub SalesOrderLineGrid()
        ' The grid is bound to the order line rows inside an outer box border. "Total" labels the
        ' summary row that the quantity column's Sum feeds.
        Dim section As New GridSection(_report.PageType, _salesOrderLineCacheItem.Data, AbstractBorderType.OuterBox, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

        section.AddColumn(DAL.Silos.SalesOrderLine.Fields.PRODUCTTEXT, ColumnType.String, ColumnSummaryType.None, Nothing, "ITEMS", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' The quantity column is declared as String but is still summed. Its "{0:n0}" format adds
        ' group separators and no decimals, so 1234 shows as "1,234".
        section.AddColumn(DAL.Silos.SalesOrderLine.Fields.ITEMQTY, ColumnType.String, ColumnSummaryType.Sum, Nothing, "Quantity", "", Nothing, 90, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        _report.AddSection(section, SpacerType.SpacerWithLine)
    End Sub

#End Region

#Region " SIGNATURE "

    Private Sub PromotionTextSection()
        ' The promotion text comes from the order row, not the lines, and is centred under the
        ' grid. Field(Of String) yields Nothing for a null value rather than throwing.
        _report.AddTextSection(_salesOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Report.Fields.PROMOTIONTEXT), Nothing, AlignmentH.Center, AbstractBorderType.InnerLine, False, False, Nothing, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Spacer)
    End Sub

    ''' <summary>
    ''' This writes a bold "RECEIVED BY" heading and a "Name:" line. A spacer of height 35 leaves
    ''' writing room before "Signature:", and a final spacer of height 10 closes the report.
    ''' </summary>
    Private Sub SignatureTextSection()
        _report.AddTextSection("RECEIVED BY", Nothing, AlignmentH.Left, AbstractBorderType.InnerLine, True, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Spacer)
        _report.AddTextSection("Name:", Nothing, AlignmentH.Left, AbstractBorderType.InnerLine, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Spacer)
        _report.AddVerticalSpacerSection(1, 35, False)
        _report.AddTextSection("Signature:", Nothing, AlignmentH.Left, AbstractBorderType.InnerLine, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Spacer)
        _report.AddVerticalSpacerSection(1, 10, False)
    End Sub

#End Region

#End Region

End Class
End Namespace
