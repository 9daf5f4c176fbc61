' Builds a landscape A4 sales order listing from up to eighteen filter values. The constructor
' stores the filters, runs the query through Helpers.RENNONOR.DataLayer.SalesOrder_List.Get at
' once, and throws if the result reports failure, so a Report instance always holds successfully
' loaded data. GenerateReport then wraps that data in a new CloudStreetReport and calls
' SalesOrder_ListGrid, which adds one grid section whose columns are bound to SalesOrder_List
' fields and whose money columns are summed. SalesOrder_ListGrid depends on _report already being
' assigned, which only GenerateReport does.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Rendering
Imports System.Drawing
Imports QUAVIRA.Common.BLL.Framework
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Namespace Reports.SalesOrder.Excel
Public Class Report
    Implements Interfaces.IReport

#Region "Private Variables"
    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it, and each GenerateReport call replaces it with
    ''' a fresh report. SalesOrder_ListGrid dereferences it, so it must not run before that
    ''' assignment.
    ''' </summary>
    Private _report As CloudStreetReport
    ''' <summary>
    ''' The filter fields are read only once, by the query in the constructor. Changing one after
    ''' construction would have no effect on the data, which is why they are ReadOnly.
    ''' </summary>
    Private ReadOnly _salesOrderNo As Integer?
    Private ReadOnly _wooCommerceNo As Integer?
    Private ReadOnly _clientPORef As String
    Private ReadOnly _filterSaleLocationID As Integer?
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _orderFromDate As Date?
    Private ReadOnly _orderToDate As Date?
    Private ReadOnly _clientTypeID As Integer?
    Private ReadOnly _accountManagerUID As Integer?
    Private ReadOnly _saleByUID As Integer?
    Private ReadOnly _filterOrderStatusID As Integer?
    Private ReadOnly _stockTypeID As Integer?
    Private ReadOnly _paymentMethodID As Integer?
    Private ReadOnly _dispatchFromDate As Date?
    Private ReadOnly _dispatchToDate As Date?
    ''' <summary>
    ''' The Boolean filters are always passed to the query as given, whereas each nullable filter
    ''' can be Nothing.
    ''' </summary>
    Private ReadOnly _isTilburyDispatch As Boolean
    Private ReadOnly _isUnpaid As Boolean
    Private ReadOnly _isNotFullyDispatched As Boolean

    ''' <summary>
    ''' Result of the constructor's query. Its Data is handed both to the CloudStreetReport and to
    ''' the GridSection, so the report and the grid use the same rows without querying again.
    ''' </summary>
    Private ReadOnly _salesOrder_ListCacheItem As CacheItem
#End Region

#Region "Constructors and Destructors"
    ''' <summary>
    ''' The constructor's parameter order differs from the argument order of SalesOrder_List.Get
    ''' below. When adding or reordering a filter, match Get's signature by position rather than
    ''' copying this list.
    ''' </summary>
    Public Sub New(ByVal SalesOrderNo As Integer?,
                ByVal WooCommerceNo As Integer?,
                ByVal ClientPORef As String,
                ByVal FilterSaleLocationID As Integer?,
              ByVal ClientID As Integer?, ByVal OrderFromDate As Date?, ByVal OrderToDate As Date?, ByVal ClientTypeID As Integer?, ByVal AccountManagerUID As Integer?, ByVal SaleByUID As Integer?, ByVal FilterOrderStatusID As Integer?, ByVal StockTypeID As Integer?, ByVal PaymentMethodID As Integer?, ByVal DispatchFromDate As Date?, ByVal DispatchToDate As Date?, ByVal IsTilburyDispatch As Boolean, ByVal IsUnpaid As Boolean, ByVal IsNotFullyDispatched As Boolean)
        _salesOrderNo = SalesOrderNo
        _wooCommerceNo = WooCommerceNo
        _clientPORef = ClientPORef
        _filterSaleLocationID = FilterSaleLocationID
        _clientID = ClientID
        _orderFromDate = OrderFromDate
        _orderToDate = OrderToDate
        _clientTypeID = ClientTypeID
        _accountManagerUID = AccountManagerUID
        _saleByUID = SaleByUID
        _filterOrderStatusID = FilterOrderStatusID
        _stockTypeID = StockTypeID
        _paymentMethodID = PaymentMethodID
        _dispatchFromDate = DispatchFromDate
        _dispatchToDate = DispatchToDate
        _isTilburyDispatch = IsTilburyDispatch
        _isUnpaid = IsUnpaid
        _isNotFullyDispatched = IsNotFullyDispatched


        ' The query runs eagerly here rather than in GenerateReport. A failing fetch therefore
        ' surfaces when the report object is created, before any rendering starts.
        _salesOrder_ListCacheItem = Helpers.RENNONOR.DataLayer.SalesOrder_List.Get(_dispatchFromDate, _dispatchToDate, _orderFromDate, _orderToDate, _accountManagerUID, _clientID, _clientTypeID, _isNotFullyDispatched, _isUnpaid, _paymentMethodID, _saleByUID, _salesOrderNo, _stockTypeID, _filterOrderStatusID, _filterSaleLocationID, _isTilburyDispatch, _wooCommerceNo, _clientPORef)
        ' A failed fetch never yields a usable object, because the constructor throws before
        ' returning. The exception carries the failed cache item itself.
        If Not _salesOrder_ListCacheItem.Success Then Throw New Structures.CacheItemException(_salesOrder_ListCacheItem, False, False)
    End Sub
#End Region

#Region "IReport Implementation"
    ''' <summary>
    ''' The file name is a fixed string and does not vary with the filters or the number of rows.
    ''' </summary>
    Public ReadOnly Property DocumentFileName() As String Implements Interfaces.IReport.DocumentFileName
        Get
            Return "Sales Order Report"
        End Get
    End Property

    Public Function GenerateReport() As CloudStreetReport Implements Interfaces.IReport.GenerateReport
        ' The report is created over the same Data the grid will bind to, in landscape to fit the
        ' wide set of columns added below.
        _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _salesOrder_ListCacheItem.Data)

        ' This call must come after _report is assigned on the line above, because the grid is
        ' built from _report.PageType.
        SalesOrder_ListGrid()

        Return _report
    End Function
#End Region

#Region "Sections"
    Private Sub SalesOrder_ListGrid()
        ' The grid takes the report's page type and the same Data rows. The only caption it
        ' receives is "Total", and the columns marked ColumnSummaryType.Sum below are the only
        ' ones given a summary.
        Dim g As GridSection = New GridSection(_report.PageType, _salesOrder_ListCacheItem.Data, AbstractBorderType.Line, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

        ' Columns appear left to right in the order they are added. The number after the header
        ' arguments is the column width, for example 60 here and 140 for the order date.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.SALESORDERNOTEXT, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Center, "Sale No", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' This column is DecimalFixed with "{0:f0}", so a value of 1234 prints as "1234" with no
        ' decimal places.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.WOOCOMMERCENO, ColumnType.DecimalFixed, ColumnSummaryType.None, AlignmentH.Left, "Web Order No", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' The order timestamp is a TextFixed column with a format string, showing day, abbreviated
        ' month, four-digit year and 24-hour time to the minute.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.ORDERDATETIME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Center, "Order Date", "", Nothing, 140, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.SALELOCATIONNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Sale Depot", "", Nothing, 140, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.CLIENTNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Buying Client", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' vbCrLf in a header splits it over two lines, so "Client" and "PO Ref" stack within the
        ' 90-wide column.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.CLIENTPOREF, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Client" & vbCrLf & "PO Ref", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.SELLINGCLIENTNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Selling Client", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.STOCKTYPENAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Stock Type", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.ORDERSTATUSNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Status", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' "{0:c2}" formats the value as currency with two decimals in the current culture. With
        ' ColumnSummaryType.Sum, the column's values are added into the grid's summary.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.NETTOTALEXCVAT, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Total" & vbCrLf & "Exc VAT", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.NETTOTALINCVAT, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Total" & vbCrLf & "Inc VAT", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.TOTALRECEIPTAMT, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Receipt", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.PAYMENTMETHODNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Payment" & vbCrLf & "Type", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.MAGICNO, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Ref", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' BooleanYesNo renders the flag as a yes/no value rather than a raw boolean.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.ISTILBURYDISPATCH, ColumnType.BooleanYesNo, ColumnSummaryType.None, AlignmentH.Center, "Tilbury" & vbCrLf & "Dispatch?", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.DELIVERYMETHODNAME, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Delivery Method", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' The scheduled dispatch date uses a date-only format, unlike the order date column, which
        ' also shows the time.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.SCHEDULEDDISPATCHDATE, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Center, "Scheduled Dispatch", "", Nothing, 100, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.DELIVERYINCVAT, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Delivery" & vbCrLf & "Inc VAT", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.SALEBYUSERINITIALS, ColumnType.TextFixed, ColumnSummaryType.None, AlignmentH.Left, "Sale By", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' The money margin columns are summed, but each percentage column beside them is not.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.MARGINEXCLDELIVERY, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Margin Excl" & vbCrLf & "Delivery", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' "{0:p1}" multiplies the value by 100 and shows one decimal, so a stored 0.253 prints as
        ' 25.3%. The column uses ColumnSummaryType.None, because adding ratios across rows would
        ' not give an overall percentage.
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.MARGINEXCLDELIVERYPERCENT, ColumnType.DecimalFixed, ColumnSummaryType.None, AlignmentH.Right, "Margin Excl" & vbCrLf & "Delivery (%)", "", Nothing, 90, Nothing, Nothing, "{0:p1}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.DELIVERYMARGIN, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Delivery" & vbCrLf & "Margin", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.DELIVERYMARGINPERCENT, ColumnType.DecimalFixed, ColumnSummaryType.None, AlignmentH.Right, "Delivery" & vbCrLf & "Margin (%)", "", Nothing, 90, Nothing, Nothing, "{0:p1}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' The margin columns come in pairs: an amount column summed with "{0:c2}", followed by its
        ' ratio column shown with "{0:p1}".
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.MARGININCLDELIVERY, ColumnType.DecimalFixed, ColumnSummaryType.Sum, AlignmentH.Right, "Margin Incl" & vbCrLf & "Delivery", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        g.AddColumn(DAL.Silos.SalesOrder_List.Fields.MARGININCLDELIVERYPERCENT, ColumnType.DecimalFixed, ColumnSummaryType.None, AlignmentH.Right, "Margin Incl" & vbCrLf & "Delivery (%)", "", Nothing, 90, Nothing, Nothing, "{0:p1}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' The grid is the report's only section, and it is added with a large spacer.
        ' GenerateReport returns the report only after this call completes.
        _report.AddSection(g, SpacerType.Large)
    End Sub
#End Region

End Class
End Namespace
