' Builds an A4 landscape supplier invoice report for the CloudStreet reporting engine from one
' filtered data fetch. The constructor stores the search text, supplier, currency and date-range
' filters and loads the matching rows at once. It throws if that load fails, so a constructed
' Report always holds successful data. GenerateReport then wraps that data in a new report and
' calls SupplierInvoiceGrid, which lays out seven columns and attaches the grid as a section. That
' order is required because the grid reads the page type from the report and adds itself to it.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Silos

Namespace Reports.SupplierInvoice.Excel


    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

#Region " Class Vars "

        ''' <summary>
        ''' Assigned only in GenerateReport, and SupplierInvoiceGrid reads it, so the grid method
        ''' must run after the report is created.
        ''' </summary>
        Private _report As CloudStreetReport
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _currencyID As Integer?
        Private ReadOnly _dateFrom As DateTime?
        Private ReadOnly _dateTo As DateTime?

#End Region

#Region " Class Properties "

        Public ReadOnly Property DocumentFileName As String = "Supplier Invoice Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' Filled once in the constructor and reused by every GenerateReport call, so repeated
        ''' calls render the same rows without fetching again.
        ''' </summary>
        Private ReadOnly _supplierInvoiceCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

#End Region

#Region " Constructor "

        Public Sub New(DBSearchText As String,
                       SupplierID As System.Nullable(Of Integer),
                       CurrencyID As System.Nullable(Of Integer),
                       DateFrom As System.Nullable(Of DateTime),
                       DateTo As System.Nullable(Of DateTime))

            _dBSearchText = DBSearchText
            _supplierID = SupplierID
            _currencyID = CurrencyID
            _dateFrom = DateFrom
            _dateTo = DateTo

            ' The data layer takes the filters in a different order from this constructor: dates
            ' first, supplier last, with Nothing in the fifth position. Keep that order when
            ' changing either signature.
            _supplierInvoiceCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice.Get(_dateFrom, _dateTo, _dBSearchText, _currencyID, Nothing, _supplierID)
            ' Throwing here stops construction, so callers never receive a Report whose fetch
            ' failed.
            If Not _supplierInvoiceCacheItem.Success Then Throw New Structures.CacheItemException(_supplierInvoiceCacheItem)

        End Sub

#End Region

#Region " GenerateReport "

        Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            ' Each call builds a new report object, replacing any earlier one held in _report.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _supplierInvoiceCacheItem.Data)

            Me.SupplierInvoiceGrid()

            Return _report

        End Function

#End Region

#Region " SupplierInvoiceGrid "

        Private Sub SupplierInvoiceGrid()
            'Generate the Table
            Dim invoiceGrid As New GridSection(_report.PageType, _supplierInvoiceCacheItem.Data, AbstractBorderType.None, False, 8, False, , False, False, "Total", , , , False)

            ' The vbCrLf in the header text splits it over two lines.
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICENO, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Invoice" & vbCrLf & "No")
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICEDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Center, "Invoice Date", , , 90, , , "{0:dd MMM yyyy}")
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.SUPPLIERNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Supplier Name")
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.CURRENCYCODE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Currency")
            ' The format string groups thousands and forces two decimals, so 1234.5 renders as
            ' 1,234.50 under a culture that uses comma grouping, and 0 renders as 0.00.
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALEXCVAT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Total Exc VAT", , , 90, , , "{0:###,0.00}")
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALVAT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Total VAT", , , 90, , , "{0:###,0.00}")
            invoiceGrid.AddColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALINCVAT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Total Inc VAT", , , 90, , , "{0:###,0.00}")

            _report.AddSection(invoiceGrid, SpacerType.NewRow)

        End Sub

#End Region

    End Class

End Namespace
