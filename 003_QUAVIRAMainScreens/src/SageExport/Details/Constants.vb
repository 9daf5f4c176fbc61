' String keys for a details screen with six Sage export tabs and an event log tab, a grid per tab,
' three unprefixed sync and export buttons, and one event log grid button. Each export grid key is
' its tab text plus "Grid", so "Sage_ExportCustomer" gives "Sage_ExportCustomerGrid".
Namespace SageExport.Details
Module Constants
    Public Const TAB_SAGE_EXPORTCUSTOMER As String = "Sage_ExportCustomer"

    Public Const TAB_SAGE_EXPORTSUPPLIER As String = "Sage_ExportSupplier"

    Public Const TAB_SAGE_EXPORTSALESINVOICE As String = "Sage_ExportSalesInvoice"

    Public Const TAB_SAGE_EXPORTCLIENTRECEIPT As String = "Sage_ExportClientReceipt"

    Public Const TAB_SAGE_EXPORTSUPPLIERINVOICE As String = "Sage_ExportSupplierInvoice"

    Public Const TAB_SAGE_EXPORTJOURNAL As String = "Sage_ExportJournal"

    Public Const TAB_EVENTLOG As String = "EventLog"

    Public Const SAGE_EXPORTCUSTOMERGRID As String = "Sage_ExportCustomerGrid"

    Public Const SAGE_EXPORTSUPPLIERGRID As String = "Sage_ExportSupplierGrid"

    Public Const SAGE_EXPORTSALESINVOICEGRID As String = "Sage_ExportSalesInvoiceGrid"

    Public Const SAGE_EXPORTCLIENTRECEIPTGRID As String = "Sage_ExportClientReceiptGrid"

    Public Const SAGE_EXPORTSUPPLIERINVOICEGRID As String = "Sage_ExportSupplierInvoiceGrid"

    Public Const SAGE_EXPORTJOURNALGRID As String = "Sage_ExportJournalGrid"

    ''' <summary>
    ''' Breaks that pattern: the event log tab is "EventLog" but its grid is "EventLog_SageGrid",
    ''' not "EventLogGrid".
    ''' </summary>
    Public Const EVENTLOG_SAGEGRID As String = "EventLog_SageGrid"

    Public Const QUICKSYNCBUTTON As String = "QUICKSYNCBUTTON"

    Public Const FULLSYNCBUTTON As String = "FULLSYNCBUTTON"

    Public Const EXPORTTOSAGEBUTTON As String = "EXPORTTOSAGEBUTTON"

    ''' <summary>
    ''' The key is the grid key upper-cased, followed by the button's action.
    ''' </summary>
    Public Const EVENTLOG_SAGEGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_SAGEGRID_EDITEVENTLOGBUTTON"
End Module
End Namespace
