' Builds an A4 portrait invoice summary report for one client invoice summary ID. The constructor
' loads four data sets up front and throws CacheItemException as soon as any load fails, so a
' constructed Report always holds successful data. GenerateReport then creates the report object
' and appends the header and footer, the summary details, the sales order line grid, the credit
' line grid and the totals grid, in that order. The agency flag read from the summary row chooses
' both the location shown in the header and the footer variant.
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Constants
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Reports.ClientInvoiceSummary.Custom

    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Stays Nothing until GenerateReport creates it, so the private section builders work only
        ''' when called from there; each GenerateReport call replaces it with a fresh report.
        ''' </summary>
        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _clientInvoiceSummaryCacheItem As CacheItem
        Private ReadOnly _salesOrderLine_ListCacheItem As CacheItem
        Private ReadOnly _salesOrderCreditLineCacheItem As CacheItem
        Private ReadOnly _salesOrder_ClientInvoiceSummaryReportCacheItem As CacheItem

        ''' <summary>
        ''' Taken from the single summary row; it picks the location lookup and the header and
        ''' footer variants.
        ''' </summary>
        Private ReadOnly _isWWAgency As Boolean

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(ByVal clientInvoiceSummaryID As Integer)
            _clientInvoiceSummaryCacheItem = DataLayer.ClientInvoiceSummary.Get(Nothing, Nothing, Nothing, clientInvoiceSummaryID, False, False, False)
            If Not _clientInvoiceSummaryCacheItem.Success Then Throw New CacheItemException(_clientInvoiceSummaryCacheItem, False, False)
            ' Exactly one summary row is required because the agency flag is read from Rows(0);
            ' zero rows or duplicate rows both throw here.
            If Not _clientInvoiceSummaryCacheItem.IsSingleRow Then Throw New CacheItemException(_clientInvoiceSummaryCacheItem, True, False)

            ' No single-row check for the line lists: an empty result is accepted and simply
            ' yields a grid with no lines.
            _salesOrderLine_ListCacheItem = DataLayer.SalesOrderLine_List.Get(Nothing, clientInvoiceSummaryID, Nothing, Nothing, False, False, Nothing, Nothing, Nothing)
            If Not _salesOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ListCacheItem, False, False)

            _salesOrderCreditLineCacheItem = DataLayer.SalesOrderCreditLine.Get(clientInvoiceSummaryID, Nothing, Nothing, Nothing)
            If Not _salesOrderCreditLineCacheItem.Success Then Throw New CacheItemException(_salesOrderCreditLineCacheItem, False, False)

            _salesOrder_ClientInvoiceSummaryReportCacheItem = DataLayer.SalesOrder_ClientInvoiceSummaryReport.Get(clientInvoiceSummaryID)
            If Not _salesOrder_ClientInvoiceSummaryReportCacheItem.Success Then Throw New CacheItemException(_salesOrder_ClientInvoiceSummaryReportCacheItem, False, False)

            ' Field(Of Boolean) cannot hold a database null, so this column must have a value for
            ' the constructor to finish.
            _isWWAgency = _clientInvoiceSummaryCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientInvoiceSummary.Fields.IsWwAgency)

            _reportTitle = "INVOICE SUMMARY"
            DocumentFileName = "ClientInvoiceSummary"
        End Sub


        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' The report is bound to the summary data, and sections appear in the order they are
            ' added below.
            _report = New CloudStreetReport(PageTypes.A4_Portrait, _clientInvoiceSummaryCacheItem.Data)

            ' Header and footer are set first; the body sections follow in page order, with the
            ' totals last.
            HeaderFooterSection()

            ClientInvoiceSummarySection()
            SalesOrderLineGrid()
            SalesOrderCreditLineGrid()
            ClientInvoiceSummary_TotalGrid()

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            Dim locationCacheItem As CacheItem
            ' The two location lookups differ only in which flag argument is True, and either one
            ' must return exactly one location row.
            If (_isWWAgency) Then
                locationCacheItem = DataLayer.Location.Get(False, False, Nothing, True)
            Else
                locationCacheItem = DataLayer.Location.Get(False, True, Nothing, False)
            End If
            If Not locationCacheItem.Success Then Throw New CacheItemException(locationCacheItem, False, False)
            If Not locationCacheItem.IsSingleRow Then Throw New CacheItemException(locationCacheItem, True, False)

            ' The header is keyed on the LocationID of that single row plus the agency flag.
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, locationCacheItem.Data.Rows(0).Field(Of Integer)(Location.Fields.LocationID), _isWWAgency))
            _report.AddFooterSection(CustomCommon.StandardFooter(_isWWAgency))
        End Sub

        Private Sub ClientInvoiceSummarySection()
            ' Lays out labelled values from the single summary row, reusing the data loaded in the
            ' constructor.
            Dim listSection As New ListSection(_report.PageType, _clientInvoiceSummaryCacheItem.Data, Nothing, 20)
            Dim col As ListSectionColumn = listSection.NewColumn(140, Nothing, 0, 30)
            col.AddItem("Invoice To:", DAL.Silos.ClientInvoiceSummary.Fields.InvoiceAddressText)
            ' The pattern prints an abbreviated weekday, two-digit day, abbreviated month name and
            ' four-digit year.
            col.AddItem("Statement Date:", DAL.Silos.ClientInvoiceSummary.Fields.StatementDateTime, Nothing, Nothing, "{0:ddd dd MMM yyyy}")
            _report.AddSection(listSection, SpacerType.Line)
        End Sub

        Private Sub SalesOrderLineGrid()
            ' The "Total" label heads the summary row; only Line Price is summed as currency,
            ' while the other columns use Count.
            Dim salesOrderLineGridSection As New GridSection(_report.PageType, _salesOrderLine_ListCacheItem.Data, BorderType.Bottom, False, 8, False, Nothing, False, False, "Total")

            salesOrderLineGridSection.AddColumn(SalesOrderline_List.Fields.SalesOrderLineNoText, ColumnType.Text, ColumnSummaryType.Count, , "Invoice No", , , 80)
            salesOrderLineGridSection.AddColumn(SalesOrderline_List.Fields.ProductInvoiceName, ColumnType.Text, ColumnSummaryType.Count, , "Invoice Items", , , Nothing)
            ' "{0:n0}" shows whole numbers with group separators, so 1234 prints as "1,234";
            ' "{0:c2}" shows the current culture's currency with two decimals.
            salesOrderLineGridSection.AddColumn(SalesOrderline_List.Fields.ItemQty, ColumnType.Text, ColumnSummaryType.Count, , "Qty", , , 80, , , "{0:n0}")
            salesOrderLineGridSection.AddColumn(SalesOrderline_List.Fields.ItemPrice, ColumnType.Text, ColumnSummaryType.Count, , "Unit Price", , , 80, , , "{0:c2}")
            salesOrderLineGridSection.AddColumn(SalesOrderline_List.Fields.LinePrice, ColumnType.Text, ColumnSummaryType.SumCurrency, , "Line Price", , , 80, , , "{0:c2}")

            _report.AddSection(salesOrderLineGridSection, SpacerType.Line)
        End Sub

        Private Sub SalesOrderCreditLineGrid()
            ' Uses the same grid layout as the sales order lines, but over the credit lines for
            ' this summary.
            Dim lineGridSection As New GridSection(_report.PageType, _salesOrderCreditLineCacheItem.Data, BorderType.Bottom, False, 8, False, Nothing, False, False, "Total")

            lineGridSection.AddColumn(SalesOrderCreditLine.Fields.SalesOrderNoText, ColumnType.Text, ColumnSummaryType.Count, , "Invoice No", , , 80)
            lineGridSection.AddColumn(SalesOrderCreditLine.Fields.CreditItemSummaryText, ColumnType.Text, ColumnSummaryType.Count, , "Credit Items", , , Nothing, , , , , , True)
            lineGridSection.AddColumn(SalesOrderCreditLine.Fields.CreditItemQty, ColumnType.Text, ColumnSummaryType.SumCurrency, , "Qty Returned", , , 90, , , "{0:n0}")
            lineGridSection.AddColumn(SalesOrderCreditLine.Fields.CreditLinePriceExcVat, ColumnType.Text, ColumnSummaryType.SumCurrency, , "Credit Amount Exc VAT", , , 90, , , "{0:c2}")

            _report.AddSection(lineGridSection, SpacerType.Line)
        End Sub

        Private Sub ClientInvoiceSummary_TotalGrid()
            ' Each row of this data set is one kind of total, shown with its excluding-VAT, VAT
            ' and including-VAT amounts.
            Dim totalsGrid As New GridSection(_report.PageType, _salesOrder_ClientInvoiceSummaryReportCacheItem.Data, BorderType.Bottom, False, 8, False, Nothing, False, False, "Total")

            ' Every column in this grid uses Count and also passes the extra True argument, unlike
            ' the two line grids above.
            totalsGrid.AddColumn(SalesOrder_ClientInvoiceSummaryReport.Fields.TotalType, ColumnType.Text, ColumnSummaryType.Count, , "Invoice Totals", , , Nothing, , , , True)
            totalsGrid.AddColumn(SalesOrder_ClientInvoiceSummaryReport.Fields.ExcVat, ColumnType.Text, ColumnSummaryType.Count, , "Exc.", , , 80, , , "{0:c2}", True)
            totalsGrid.AddColumn(SalesOrder_ClientInvoiceSummaryReport.Fields.VAT, ColumnType.Text, ColumnSummaryType.Count, , "VAT", , , 80, , , "{0:c2}", True)
            totalsGrid.AddColumn(SalesOrder_ClientInvoiceSummaryReport.Fields.IncVat, ColumnType.Text, ColumnSummaryType.Count, , "Inc.", , , 80, , , "{0:c2}", True)

            _report.AddSection(totalsGrid, SpacerType.Line)
        End Sub

    End Class

End Namespace
