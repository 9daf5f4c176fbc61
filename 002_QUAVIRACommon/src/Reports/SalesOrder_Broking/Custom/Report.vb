' Builds a broking invoice for one sales order as an A4 portrait report. The constructor loads the
' order's header row and its line list from the data layer, and throws if either fetch fails. It
' also sets the document file name. GenerateReport then creates a new report bound to the header
' data and calls the private section builders in a fixed order. Each builder appends to the shared
' _report field, so the builders only work after GenerateReport has assigned it.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.SalesOrder_Broking.Custom
''' <summary>
''' Callers construct with an order ID, read DocumentFileName if needed, then call GenerateReport;
''' all data is fetched up front in the constructor, not during rendering.
''' </summary>
Public Class Report
    Implements IReport


#Region "Variables"

    ''' <summary>
    ''' Nothing until GenerateReport assigns it; every section builder below dereferences it, so
    ''' none may run before that assignment.
    ''' </summary>
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
    Private ReadOnly _reportTitle As String

    ''' <summary>
    ''' Header data for one order; the constructor rejects anything other than exactly one row,
    ''' which is what lets the builders read Rows(0) without a bounds check.
    ''' </summary>
    Private ReadOnly _salesOrder_ReportCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Line items for the order; only Success is checked, so this may hold zero rows and the lines
    ''' grid then renders with no data rows.
    ''' </summary>
    Private ReadOnly _salesOrderLine_ListCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set only in the constructor, e.g. an order number text of SO123 gives BrokingInvoice_SO123.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

#End Region


    Public Sub New(salesOrderID As Integer)
        _salesOrder_ReportCacheItem = DataLayer.SalesOrder_Report.Get(salesOrderID)
        ' Success is checked before row count so the single-row check only runs against a fetch
        ' that actually returned data.
        If Not (_salesOrder_ReportCacheItem.Success) Then Throw New CacheItemException(_salesOrder_ReportCacheItem)
        ' Zero rows and several rows both throw here, using the overload with the extra True
        ' argument, keeping every later Rows(0) read valid.
        If Not (_salesOrder_ReportCacheItem.IsSingleRow) Then Throw New CacheItemException(_salesOrder_ReportCacheItem, True)

        ' The order ID in the last position is what ties these lines to the order; the earlier
        ' positional arguments are passed as Nothing, True or left at their defaults.
        _salesOrderLine_ListCacheItem = DataLayer.SalesOrderLine_List.Get(Nothing, Nothing, Nothing, Nothing, True, ,
                                                                          salesOrderID)
        If Not (_salesOrderLine_ListCacheItem.Success) Then Throw New CacheItemException(_salesOrderLine_ListCacheItem)


        ' _Let's default this to something
        _reportTitle = "Broking Invoice"

        ' _I've not bothered splitting off the Title for this one.
        DocumentFileName &= $"BrokingInvoice_{_salesOrder_ReportCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Report.Fields.SALESORDERNOTEXT)}"
    End Sub


#Region "Methods"

    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements IReport.GenerateReport
        ' A fresh report is built on each call, so calling GenerateReport twice yields two
        ' separate reports rather than one with duplicated sections.
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Portrait, _salesOrder_ReportCacheItem.Data)

        ' Header and footer are registered first; the body sections that follow are added in call
        ' order, which is the order they appear down the page.
        Call HeaderFooterSection()

        ' _Page 1: Section 1: Header
        Call SalesOrderSection()

        ' _Page 1: Section 2: List - Order To/Send From
        Call SalesOrder_DeliverySection()

        ' _ Page 1: Section 3: Grid - Lines
        Call SalesOrderLineGrid()

        ' _Page 1: Section 4: Grid - Totals
        Call SalesOrder_TotalGrid()

        ' Called last so the promotion text follows the totals grid.
        Call PromotionTextSection()

        Return _report
    End Function


    Private Sub HeaderFooterSection()
        ' The sale location ID is read as a nullable Integer, so a null in the header row reaches
        ' LocationHeader as Nothing instead of raising a conversion error.
        _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle,
                                                             _salesOrder_ReportCacheItem.Data.Rows(0) _
                                                             .Field(Of Integer?)(DAL.Silos.SalesOrder_Report.Fields _
                                                             .SALELOCATIONID)))

        _report.AddFooterSection(CustomCommon.StandardFooter())
    End Sub

    Private Sub SalesOrderSection()
        ' Bound to the header table with the third positional argument left at its default;
        ' Row_Gap 20 and bottom padding 8 are in the reporting library's layout units.
        Dim _ListSection As New ListSection(_report.PageType,
                                            _salesOrder_ReportCacheItem.Data,
                                            ,
                                            Row_Gap:=20,
                                            _Pad_Top_Bottom:=False,
                                            _paddingBottom:=8)

        ' One full-width column with no left padding; its items appear in the order they are added
        ' below.
        Dim _column As ListSectionColumn = _ListSection.NewColumn(PageWidthPercent:=100,
                                                                  _pad_Left:=0,
                                                                  _padding_Bottom:=30)
        _column.AddItem("Order No",
                        DAL.Silos.SalesOrder_Report.Fields.SALESORDERNOTEXT)

        ' The format string gives abbreviated weekday, two-digit day, short month name and
        ' four-digit year.
        _column.AddItem("Order Date:",
                        DAL.Silos.SalesOrder_Report.Fields.INVOICEDATE,
                        FieldFormatString:="{0:ddd dd MMM yyyy}")

        _column.AddItem("Order Due Date:",
                        DAL.Silos.SalesOrder_Report.Fields.INVOICEDUEDATE,
                        FieldFormatString:="{0:ddd dd MMM yyyy}")

        _column.AddItem("Client:",
                        DAL.Silos.SalesOrder_Report.Fields.CLIENTNAME)


        ' Wrap lets long free-text notes run onto further lines instead of being cut at the column
        ' edge.
        _column.AddItem("Notes:",
                        DAL.Silos.SalesOrder_Report.Fields.PERSONALMSG,
                        Wrap:=True)

        _report.AddSection(_ListSection)
    End Sub

    Private Sub SalesOrder_DeliverySection()
        Dim _ListSection As New ListSection(_report.PageType,
                                            _salesOrder_ReportCacheItem.Data,
                                            ,
                                            Row_Gap:=20,
                                            _Pad_Top_Bottom:=False,
                                            _paddingBottom:=8)

        ' Positional arguments here; the second, 220, is the left indent noted inline, and 30
        ' matches the bottom padding used by the named-argument columns.
        Dim _CustomerColumn As ListSectionColumn = _ListSection.NewColumn(100,
                                                                          220,  'Indent for Logo
                                                                          0,
                                                                          30)
        ' Second column of the same list section, at 80 percent width and no left indent.
        Dim _DeliveryColumn As ListSectionColumn = _ListSection.NewColumn(PageWidthPercent:=80,
                                                                          _pad_Left:=0,
                                                                          _padding_Bottom:=30)

        _CustomerColumn.AddItem("ORDER TO:",
                        DAL.Silos.SalesOrder_Report.Fields.INVOICEADDRESSTEXT)

        _DeliveryColumn.AddItem("DELIVER TO:",
                                DAL.Silos.SalesOrder_Report.Fields.DELIVERYADDRESSTEXT)

        ' SpacerType.LG adds the library's large spacer after this section, as do both grids that
        ' follow.
        _report.AddSection(_ListSection, SpacerType.LG)
    End Sub

    Private Sub SalesOrderLineGrid()

        ' Bound to the line list rather than the header table, so it renders one data row per
        ' order line.
        Dim _GridSection As New GridSection(_report.PageType,
                                            _salesOrderLine_ListCacheItem.Data,
                                            AbstractBorderType.All)

        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_List.Fields.PRODUCTFULLNAME,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.None,
                               Header:="Order Items")

        ' {0:n0} shows the quantity with group separators and no decimals, e.g. 1234 shows as
        ' 1,234.
        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_List.Fields.ITEMQTY,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.None,
                               Header:="Qty",
                               ColumnWidth:=80,
                               FieldFormatString:="{0:n0}")

        ' {0:c2} uses the current culture's currency symbol with two decimal places.
        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_List.Fields.BROKINGITEMPRICE,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.None,
                               Header:="Broking Price",
                               ColumnWidth:=80,
                               FieldFormatString:="{0:c2}")

        ' The only column with ColumnSummaryType.Sum, so the grid's summary row carries the total
        ' of line prices, e.g. lines of 10.00 and 2.50 give 12.50.
        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_List.Fields.BROKINGLINEPRICE,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.Sum,
                               Header:="Broking Line Price",
                               ColumnWidth:=80,
                               FieldFormatString:="{0:c2}")

        _report.AddSection(_GridSection, SpacerType.LG)
    End Sub

    Private Sub SalesOrder_TotalGrid()

        ' Bound to the single header row, so this grid has exactly one data row.
        Dim _GridSection As New GridSection(_report.PageType,
                                            _salesOrder_ReportCacheItem.Data,
                                            AbstractBorderType.All)

        ' Bold fixed label placed in the first column under the Invoice Totals group.
        _GridSection.AddStaticTextColumn(HeaderText:="Order Total:",
                                         Group:="Invoice Totals",
                                         _bold:=True)

        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_Report.Fields.BROKINGGOODSINCVAT,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.None,
                               Header:="Exc VAT",
                               ColumnWidth:=80,
                               FieldFormatString:="{0:c2}",
                               ShowSubTotal:=True)

        ' This column prints the literal text £0.00 rather than a field value, so it does not vary
        ' with the order's data.
        _GridSection.AddStaticTextColumn(HeaderText:="£0.00",
                                         ColumnWidth:=80,
                                         Group:="VAT",
                                         _bold:=True,
                                         AlignH:=AlignmentH.Right)

        _GridSection.AddColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_Report.Fields.BROKINGGOODSINCVAT,
                               CloudStreet.Reporting.Constants.ColumnType.Field,
                               ColumnSummaryType.None,
                               Header:="Inc VAT",
                               ColumnWidth:=80,
                               FieldFormatString:="{0:c2}",
                               ShowSubTotal:=True)

        _report.AddSection(_GridSection, SpacerType.LG)
    End Sub

    Private Sub PromotionTextSection()
        ' Reads the promotion text from the single header row; a null field value is passed
        ' straight to AddTextSection.
        _report.AddTextSection(_salesOrder_ReportCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Report.Fields.PROMOTIONTEXT))
    End Sub


#End Region

End Class
End Namespace
