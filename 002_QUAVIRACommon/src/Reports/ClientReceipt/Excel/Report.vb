' Builds an A4 landscape list of client receipts as a single grid section for the CloudStreet
' reporting engine. The constructor stores the optional filters, runs the receipt query at once
' and throws if the query fails, so a constructed instance always holds a successful result.
' GenerateReport wraps that result in a new CloudStreetReport and then calls ClientReceiptGrid.
' ClientReceiptGrid reads the report's page type, defines the columns and adds the section to the
' report. Because the query runs only in the constructor, calling GenerateReport again rebuilds
' the layout from the same results without querying again.
Imports CloudStreet.Reporting.Rendering

Namespace Reports.ClientReceipt.Excel
Public Class Report
    Implements CloudStreet.Reporting.Interfaces.IReport

    'report stuff
    Private _report As CloudStreetReport
    ''' <summary>
    ''' Nullable filters are passed to the query in the constructor as they are, including any that
    ''' are Nothing.
    ''' </summary>
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _paymentMethodID As Integer?
    Private ReadOnly _voucherNo As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _dateFrom As Date?
    Private ReadOnly _dateTo As Date?
    Private ReadOnly _isWWAgency As Boolean
    Private ReadOnly _isNotWWAgency As Boolean

    'results
    Private ReadOnly _clientReceiptCacheItem As DAL.Framework.CacheItem
    Public ReadOnly Property DocumentFileName As String = "Client Receipt Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(ByVal ClientID As Integer?, ByVal PaymentMethodID As Integer?, ByVal VoucherNo As Integer?, ByVal LocationID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal IsWWAgency As Boolean, ByVal IsNotWWAgency As Boolean)
        _clientID = ClientID
        _paymentMethodID = PaymentMethodID
        _voucherNo = VoucherNo
        _locationID = LocationID
        _dateFrom = DateFrom
        _dateTo = DateTo
        _isWWAgency = IsWWAgency
        _isNotWWAgency = IsNotWWAgency

        ' Running the query here means a failure shows up when the report object is created, not
        ' when it is rendered.
        _clientReceiptCacheItem = Helpers.RENNONOR.DataLayer.ClientReceipt.Get(_dateFrom, _dateTo, _clientID, Nothing, _locationID, _paymentMethodID, _voucherNo, _isNotWWAgency, _isWWAgency)
        ' An unsuccessful lookup is raised with the cache item attached, so GenerateReport and the
        ' grid never see a failed result.
        If Not _clientReceiptCacheItem.Success Then Throw New Structures.CacheItemException(_clientReceiptCacheItem)
    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
        ' A new report object is made on each call, so repeated calls do not pile up duplicate
        ' sections.
        _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _clientReceiptCacheItem.Data)

        ClientReceiptGrid()

        Return _report
    End Function

    Private Sub ClientReceiptGrid()
        ' Columns appear from left to right in the order of the AddColumn calls below.
        Dim section As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _clientReceiptCacheItem.Data, CloudStreet.Reporting.Constants.AbstractBorderType.Columns, False, 8)


        ' This format shows a two-digit day, the short month name, a four-digit year and the time
        ' on a 24-hour clock.
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.RECEIPTDATETIME, CloudStreet.Reporting.Constants.ColumnType.DateAndTime, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Centre, "Receipt Date",  , , 140, ,, "{0:dd MMM yyyy HH:mm}")
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.LOCATIONNAME, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Depot",  , , , ,)
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.ADDEDBYUSERINITIALS, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Added By",  , , 60, ,)
        ' vbNewLine splits this header over two lines, and the next column does the same.
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.SALEBYUSERINITIALS, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Related" + vbNewLine + "Sale By",  , , 60, ,)
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.SALESORDERNOTEXT, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Related" + vbNewLine + "Sales Order No",  , , 90, ,)
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.PAYMENTMETHODNAME, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Payment Type",  , , , ,)
        ' f0 prints the number with no decimals and no group separators, so 1234 shows as 1234.
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.VOUCHERNO, CloudStreet.Reporting.Constants.ColumnType.Int, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Voucher No",  , , 60, , , "{0:f0}")
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.CLIENTNAME, CloudStreet.Reporting.Constants.ColumnType.String, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Client",  , , , ,)
        ' This is the only column with a Sum summary type, so receipt amounts are the only values
        ' totalled. c2 shows currency with two decimals, so 12.5 shows as 12.50 with the current
        ' culture's currency symbol.
        section.AddColumn(DAL.Silos.ClientReceipt.Fields.RECEIPTAMT, CloudStreet.Reporting.Constants.ColumnType.Currency, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Amount",  , , 90, , , "{0:c2}")


        ' The section is added only after all nine columns have been defined on it.
        _report.AddSection(section, CloudStreet.Reporting.Constants.SpacerType.SpaceBefore)
    End Sub

End Class
End Namespace
