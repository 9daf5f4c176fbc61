' Generates the gift voucher report as one A4 landscape grid. The constructor records the client,
' voucher number, web shop reference and two flag filters, then loads the matching vouchers from
' the data layer at once. If that load fails it throws a CacheItemException. GenerateReport
' creates the CloudStreetReport over the loaded data and then calls VoucherNo_ListGrid. That
' method defines the columns against the report's page type and adds the grid, with totals for the
' voucher value and the value remaining.
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Silos.Constants
Imports QUAVIRA.Common.DAL.Silos

Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Constants

Namespace Reports.GiftVoucher.Excel
    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

        ''Parameters
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _voucherNo As Integer?
        Private ReadOnly _wooCommerceVoucherNo As String
        ''' <summary>
        ''' Unlike the nullable ID filters, these two flags are plain Booleans, so True or False is
        ''' always passed to the data layer and they can never be left unset.
        ''' </summary>
        Private ReadOnly _hasValueRemaining As Boolean
        Private ReadOnly _isDispatched As Boolean

        ''CacheItems
        Private ReadOnly _voucherNo_ListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#Region "Constructors"
        Public Sub New(ClientID As Integer?, VoucherNo As Integer?, WooCommerceVoucherNo As String, HasValueRemaining As Boolean, IsDispatched As Boolean)

            ''Set download file name
            DocumentFileName = "Gift Voucher Report"

            ''Set parameters
            _clientID = ClientID
            _voucherNo = VoucherNo
            _wooCommerceVoucherNo = WooCommerceVoucherNo
            _hasValueRemaining = HasValueRemaining
            _isDispatched = IsDispatched
            'Populate cacheitems
            _voucherNo_ListCacheItem = DataLayer.VoucherNo_List.Get(_clientID, _hasValueRemaining, _isDispatched, _voucherNo, _wooCommerceVoucherNo)
            ' Get takes the client, then both flags, then the voucher number and the web shop
            ' reference, an order that differs from this constructor's, so keep it when editing. A
            ' failed fetch throws here.
            If Not _voucherNo_ListCacheItem.Success Then Throw New Structures.CacheItemException(_voucherNo_ListCacheItem, False, False)

        End Sub

#End Region

#Region "Generate Functions"

        Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
            ' _report has to exist before VoucherNo_ListGrid runs, because that method reads
            ' _report.PageType and adds its section to _report.
            _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(PageTypes.A4_Landscape, _voucherNo_ListCacheItem.Data)
            VoucherNo_ListGrid()
            Return _report
        End Function
        Private Sub VoucherNo_ListGrid()

            Dim voucherNoListGrid As GridSection
            voucherNoListGrid = New GridSection(_report.PageType, _voucherNo_ListCacheItem.Data, AbstractBorderType.Full_Border, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.VOUCHERNOTEXT, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Voucher No")
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.WOOCOMMERCEVOUCHERNO, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Web Shop" & vbCrLf & "Reference")
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.CLIENTNAME, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Buying Client")
            ' This is a Text column with a custom .NET date pattern: a two-digit day, the short
            ' month name, a four-digit year and 24-hour time.
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.ORDERDATETIME, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Center, "Order Date", , , 140, , , "{0:dd MMM yyyy HH:mm}")
            ' Both value columns use Sum, so the grid totals the original and the remaining
            ' voucher value over all listed rows. For example, vouchers worth 20 and 30 with 5
            ' left on the second give totals of £50.00 and £5.00 under a UK culture.
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.VOUCHERVALUE, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Voucher" & vbCrLf & "Value", , , 90, , , "{0:c2}")
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.VALUEREMAINING, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Value" & vbCrLf & "Remaining", , , 90, , , "{0:c2}")
            ' ISDISPATCHED is bound as a centred Bit column 100 wide, unlike the decimal columns,
            ' which are 90 wide.
            voucherNoListGrid.AddColumn(VoucherNo_List.Fields.ISDISPATCHED, CloudStreet.Reporting.Constants.ColumnType.Bit, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Center, "Dispatched?", , , 100)
            _report.AddSection(voucherNoListGrid, CloudStreet.Reporting.Constants.SpacerType.Full)

        End Sub

#End Region

    End Class
End Namespace
