' Builds a client balances report from a filtered client receipt and balance list. The constructor
' stores the filter values and fetches the list straight away, so an instance only exists if that
' fetch succeeded. GenerateReport then creates a landscape A4 report over the fetched data and
' adds one grid section. The grid method reads the report held in _report, so it can only run
' after GenerateReport has created that report.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Reports.ClientReceipt_Balance.Excel
    Public Class Report : Implements IReport

        ''' <summary>
        ''' Not ReadOnly because GenerateReport assigns it. It stays Nothing until GenerateReport
        ''' runs, and each call replaces it with a new report.
        ''' </summary>
        Private _report As CloudStreetReport
        ''' <summary>
        ''' The filter fields below are set once in the constructor. They are read only when passing
        ''' them to the list fetch.
        ''' </summary>
        Private ReadOnly _isNotReconciled As Boolean
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _clientTypeID As Integer?
        Private ReadOnly _accountManagerUID As Integer?
        Private ReadOnly _filterDirectDebitScheduleTypeID As Integer?
        Private ReadOnly _lastUnallocatedInvoiceDateFrom As Date?
        Private ReadOnly _lastUnallocatedInvoiceDateTo As Date?
        Private ReadOnly _lastSaleLocationID As Integer?
        Private ReadOnly _isWWAgency As Boolean
        Private ReadOnly _isNotWWAgency As Boolean
        Private ReadOnly _isActive As Boolean
        ''' <summary>
        ''' Fetched once, in the constructor. Every later GenerateReport call reuses this same Data,
        ''' so building the report again does not fetch the list again.
        ''' </summary>
        Private ReadOnly _clientReceipt_BalanceListCacheItem As CacheItem

        ''' <summary>
        ''' The file name is fixed and does not change with the filters used.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Client Balances Report" Implements IReport.DocumentFileName

        Public Sub New(IsNotReconciled As Boolean, DBSearchText As String, ClientTypeID As Integer?, AccountManagerUID As Integer?, FilterDirectDebitScheduleTypeID As Integer?, LastUnallocatedInvoiceDateFrom As Date?, LastUnallocatedInvoiceDateTo As Date?, LastSaleLocationID As Integer?, IsWWAgency As Boolean, IsNotWWAgency As Boolean, IsActive As Boolean)

            _isNotReconciled = IsNotReconciled
            _dBSearchText = DBSearchText
            _clientTypeID = ClientTypeID
            _accountManagerUID = AccountManagerUID
            _filterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
            _lastUnallocatedInvoiceDateFrom = LastUnallocatedInvoiceDateFrom
            _lastUnallocatedInvoiceDateTo = LastUnallocatedInvoiceDateTo
            _lastSaleLocationID = LastSaleLocationID
            _isWWAgency = IsWWAgency
            _isNotWWAgency = IsNotWWAgency
            _isActive = IsActive

            ' Positional call, so the arguments follow Get's parameter order, not this
            ' constructor's; the dates come before the manager, and the not-QUAVIRA flag before
            ' the QUAVIRA flag.
            _clientReceipt_BalanceListCacheItem = Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.Get(_dBSearchText, _lastUnallocatedInvoiceDateFrom, _lastUnallocatedInvoiceDateTo, _accountManagerUID, _clientTypeID, _filterDirectDebitScheduleTypeID, _isActive, _isNotReconciled, _isNotWWAgency, _isWWAgency, _lastSaleLocationID)

            ' A failed fetch throws with the cache item attached. A caller therefore never holds a
            ' Report whose data failed to load.
            If Not _clientReceipt_BalanceListCacheItem.Success Then
                Throw New CacheItemException(_clientReceipt_BalanceListCacheItem)
            End If
        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

            ' The report and the grid both get the same Data. The grid takes its page type from
            ' this report, so this line must come before the grid is built.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _clientReceipt_BalanceListCacheItem.Data)

            ' Runs after _report is set, because the grid method reads _report.PageType and adds
            ' its section to _report.
            ClientReceipt_BalanceListGrid()

            Return _report
        End Function

        Private Sub ClientReceipt_BalanceListGrid()

            ' totalsText labels the summary row. That row holds the totals of the columns declared
            ' with ColumnSummaryType.Total below.
            Dim listgrid = New GridSection(_report.PageType, _clientReceipt_BalanceListCacheItem.Data, AbstractBorderType.GridBorder, False, 8, totalsText:="Total")

            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.CLIENTTYPENAME, width:=120, header:="Type")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.SAGEREF, width:=90, header:="A/C")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.CLIENTNAME, width:=160, header:="Client")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, width:=160, header:="Account Manager")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.DIRECTDEBITSCHEDULETYPENAME, width:=120, header:="Direct Debit" & vbNewLine & " Type")
            ' The three currency columns pass their settings by position and are the only columns
            ' that are summed into the totals row. The format "{0:c2}" shows a currency value with
            ' two decimal places.
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.CLIENTBALANCE, ColumnType.Currency, ColumnSummaryType.Total, AlignmentH.Right, "Account" & vbNewLine & "Balance", , , 90, , , "{0:c2}")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.UNALLOCATEDINVOICEAMT, ColumnType.Currency, ColumnSummaryType.Total, AlignmentH.Right, "Unpaid" & vbNewLine & "Invoices", , , 90, , , "{0:c2}")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.UNALLOCATEDRECEIPTAMT, ColumnType.Currency, ColumnSummaryType.Total, AlignmentH.Right, "Unallocated" & vbNewLine & "Receipts", , , 90, , , "{0:c2}")
            ' Both date columns are centred and formatted as a two-digit day, an abbreviated month
            ' name and a four-digit year.
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.LASTUNALLOCATEDINVOICEDATE, , , AlignmentH.Center, "Last Unallocated" & vbNewLine & "Invoice Date", , , 80, , , "{0:dd MMM yyyy}")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.LASTINVOICEDATE, , , AlignmentH.Center, "Last Invoice Date" & vbNewLine & "(Non-web)", , , 80, , , "{0:dd MMM yyyy}")
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.LASTSALELOCATIONNAME, width:=120, header:="Last Sale Depot" & vbNewLine & "(Non-web)")
            ' The two Boolean columns use named arguments instead of the positional ones used
            ' above.
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.ISSENTSTATEMENTS, ColumnType.Boolean, width:=90, header:="Send" & vbNewLine & "Statements?", horizontalAlignment:=AlignmentH.Center)
            listgrid.AddColumn(ClientReceipt_BalanceList.Fields.ISACTIVE, ColumnType.Boolean, width:=60, header:="Client" & vbNewLine & "Active?", horizontalAlignment:=AlignmentH.Center)

            ' This grid is the only section added to the report. It is followed by a medium
            ' spacer.
            _report.AddSection(listgrid, SpacerType.Medium)
        End Sub

    End Class
End Namespace
