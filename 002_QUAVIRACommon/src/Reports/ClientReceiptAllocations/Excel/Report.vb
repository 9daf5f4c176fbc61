' Builds an A4 landscape list of client receipt rows, each with its sale number, invoice date,
' invoice, receipt and allocated amounts, as one grid section for the CloudStreet reporting
' engine. The constructor stores the optional filters, runs the reconciliation query at once and
' throws on failure, so GenerateReport can rely on a successful result. GenerateReport creates a
' new CloudStreetReport over that data and then calls ClientReceiptReconciliationGrid. That method
' needs the report's page type, defines eight columns with no summary type set on any of them, and
' attaches the section.
Namespace Reports.ClientReceiptAllocations.Excel
Public Class Report
    Implements CloudStreet.Reporting.Interfaces.IReport

    'report stuff
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
    ''' <summary>
    ''' Nullable filters are passed to the reconciliation query as they are, including any that are
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _paymentMethodID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _dateFrom As Date?
    Private ReadOnly _dateTo As Date?
    Private ReadOnly _isWWAgency As Boolean
    Private ReadOnly _isNotWWAgency As Boolean

    'results
    Private ReadOnly _clientReceiptReconciliationCacheItem As DAL.Framework.CacheItem
    Public ReadOnly Property DocumentFileName As String = "Client Receipt Allocation Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(ByVal ClientID As Integer?, ByVal PaymentMethodID As Integer?, ByVal LocationID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal IsWWAgency As Boolean, ByVal IsNotWWAgency As Boolean)

        _clientID = ClientID
        _paymentMethodID = PaymentMethodID
        _locationID = LocationID
        _dateFrom = DateFrom
        _dateTo = DateTo
        _isWWAgency = IsWWAgency
        _isNotWWAgency = IsNotWWAgency

        ' Querying in the constructor makes a failing lookup surface when the object is built,
        ' before any layout work starts.
        _clientReceiptReconciliationCacheItem = Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.Get(_dateFrom, _dateTo, _clientID, _locationID, _paymentMethodID, Nothing, _isNotWWAgency, _isWWAgency)
        ' Failure is raised with the cache item attached, so later methods only ever work with
        ' successful data.
        If Not _clientReceiptReconciliationCacheItem.Success Then Throw New Structures.CacheItemException(_clientReceiptReconciliationCacheItem)

    End Sub

    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
        ' The report is recreated on every call, so each generated report starts with no sections.
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _clientReceiptReconciliationCacheItem.Data)

        ClientReceiptReconciliationGrid()

        Return _report

    End Function

    Private Sub ClientReceiptReconciliationGrid()

        ' The section uses the same data as the report, and columns render in the order they are
        ' added below.
        Dim section As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _clientReceiptReconciliationCacheItem.Data, CloudStreet.Reporting.Constants.AbstractBorderType.Columns, False, 8)

        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTNAME, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Client",  , , 200, , )
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTDATETIME, CloudStreet.Reporting.Constants.ColumnType.DateAndTime, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Receipt Date",  , , 150, , , "{0:dd MMM yyyy HH:mm}")
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.PAYMENTMETHODNAME, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Payment Type",  , , 90, , )
        ' f0 shows the sale number without decimals or separators, so 5012 shows as 5012.
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.SALESORDERNO, CloudStreet.Reporting.Constants.ColumnType.Int, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Sale No",  , , 90, , , "{0:f0}")
        ' This column shows only the date, unlike the receipt column above, which also shows the
        ' 24-hour time.
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.INVOICEDATE, CloudStreet.Reporting.Constants.ColumnType.DateAndTime, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Invoice Date",  , , 90, , , "{0:dd MMM yyyy}")
        ' None of the three amount columns is marked for summing. c2 shows two decimals in the
        ' current culture's currency, so 99.9 shows as 99.90.
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.NETTOTALINCVAT, CloudStreet.Reporting.Constants.ColumnType.Currency, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Invoice Amt",  , , 90, , , "{0:c2}")
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTAMT, CloudStreet.Reporting.Constants.ColumnType.Currency, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Receipt Amt",  , , 90, , , "{0:c2}")
        section.AddColumn(DAL.Silos.ClientReceiptReconciliation.Fields.ALLOCATEDAMT, CloudStreet.Reporting.Constants.ColumnType.Currency, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Allocated Amt",  , , 90, , , "{0:c2}")

        ' The section is attached only after all eight columns are defined on it.
        _report.AddSection(section, CloudStreet.Reporting.Constants.SpacerType.SpaceBefore)

    End Sub

End Class
End Namespace
