' Builds a single-page-type A4 portrait sales document (an invoice, credit note or commission
' invoice) for one sales order. The constructor loads and checks the sales order header, its
' lines, its credit lines and its invoice totals. It then fixes the title and file name from the
' broking flag and the sign of the net total. GenerateReport creates _report bound to the header
' table and calls the section builders in a fixed order, so each one appends below the one before
' it. The builders read the data and flags cached by the constructor, and the bank details builder
' fetches the config row itself.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.SalesOrder.Custom
Public Class Report : Implements IReport

    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it, and every section builder dereferences it, so
    ''' those builders only work when called from GenerateReport.
    ''' </summary>
    Dim _report As CloudStreetReport

    Private ReadOnly _reportTitle As String
    Private ReadOnly _salesOrderCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_ListCacheItem As CacheItem
    Private ReadOnly _salesOrderCreditLineCacheItem As CacheItem
    Private ReadOnly _salesOrder_InvoiceReportCacheItem As CacheItem
    ''' <summary>
    ''' Read from the header row, this flag changes the title, the file name prefix and the invoice
    ''' address field, and it hides the client, PO and notes items.
    ''' </summary>
    Private ReadOnly _isBroking As Boolean
    ''' <summary>
    ''' Selects the header and footer variant and which bank details text is printed.
    ''' </summary>
    Private ReadOnly _isWWAgencySaleLocation As Boolean

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    ''' <summary>
    ''' All four datasets are fetched here, so a data failure surfaces as a CacheItemException at
    ''' construction rather than part way through rendering.
    ''' </summary>
    Public Sub New(salesOrderID As Integer)

        _salesOrderCacheItem = DataLayer.SalesOrder_Report.Get(salesOrderID)
        If Not (_salesOrderCacheItem.Success) Then Throw New CacheItemException(_salesOrderCacheItem)
        ' Every later read of the header uses Rows(0), so the header must come back as exactly one
        ' row.
        If Not _salesOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_salesOrderCacheItem, True)

        ' Only Success is checked for the line list, so an order with no lines passes and simply
        ' renders an empty grid.
        _salesOrderLine_ListCacheItem = DataLayer.SalesOrderLine_List.Get(Nothing, Nothing, Nothing, Nothing, True, False, salesOrderID, Nothing, Nothing)
        If Not (_salesOrderLine_ListCacheItem.Success) Then Throw New CacheItemException(_salesOrderLine_ListCacheItem)

        ' Credit lines may also be empty, since no row count is checked.
        _salesOrderCreditLineCacheItem = DataLayer.SalesOrderCreditLine.Get(Nothing, Nothing, Nothing, salesOrderID)
        If Not (_salesOrderCreditLineCacheItem.Success) Then Throw New CacheItemException(_salesOrderCreditLineCacheItem)

        _salesOrder_InvoiceReportCacheItem = DataLayer.SalesOrder_InvoiceReport.Get(salesOrderID)
        If Not (_salesOrder_InvoiceReportCacheItem.Success) Then Throw New CacheItemException(_salesOrder_InvoiceReportCacheItem)

        ' Field(Of Boolean) throws on DBNull, so both flag columns must be non-null in the header
        ' row.
        _isBroking = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISBROKING)
        _isWWAgencySaleLocation = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISWWAGENCYSALELOCATION)

        If _isBroking Then
            _reportTitle = "Commission Invoice"
        Else
            ' The comparison is nullable: a null total gives Nothing, which the If treats as False
            ' and so yields "Invoice". For example, -12.50 gives "Credit Note", and 0 gives
            ' "Invoice". Broking orders are titled "Commission Invoice" even when negative.
            If _salesOrderCacheItem.Data.Rows(0).Field(Of Decimal?)(SalesOrder_Report.Fields.NETTOTALINCVAT) < 0 Then
                _reportTitle = "Credit Note"
            Else
                _reportTitle = "Invoice"
            End If
        End If

        ' For example, SALESORDERNOTEXT "SO1234" gives "Invoice_SO1234", or
        ' "CommissionInvoice_SO1234" when broking. Credit notes still use the "Invoice" prefix,
        ' and a null order number leaves "Invoice_".
        DocumentFileName = $"{If(_isBroking, "CommissionInvoice", "Invoice")}_{_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.SALESORDERNOTEXT)}"

    End Sub


    ''' <summary>
    ''' The call order below sets the top-to-bottom order of the sections on the page, and the
    ''' header and footer are registered first.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

        _report = New CloudStreetReport(PageTypes.A4_Portrait, _salesOrderCacheItem.Data)

        HeaderFooterSection()
        SalesOrderSection()
        SalesOrder_AddressSection()
        SalesOrderLineGrid()
        SalesOrderCreditLineGrid()
        ' The delivery grid appears only for a positive delivery total. A null value compares as
        ' Nothing and skips it, as do zero and negative values.
        If _salesOrderCacheItem.Data.Rows(0).Field(Of Decimal?)(SalesOrder_Report.Fields.DELIVERYINCVAT) > 0 Then
            SalesOrder_DeliveryTotalGrid()
        End If
        SalesOrder_TotalGrid()
        PromotionTextSection()
        BankDetailsTextSection()

        Return _report

    End Function


    Private Sub HeaderFooterSection()

        ' Passes the title chosen in the constructor and the possibly null sale location id to the
        ' shared location header.
        _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _salesOrderCacheItem.Data.Rows(0).Field(Of Integer?)(SalesOrder_Report.Fields.SALELOCATIONID), _isWWAgencySaleLocation))
        _report.AddFooterSection(CustomCommon.StandardFooter(_isWWAgencySaleLocation))

    End Sub

    Private Sub SalesOrderSection()

        Dim section As ListSection

        section = New ListSection(_report.PageType, _salesOrderCacheItem.Data,
            columnCount:=20,
            RowHeadingBorder:=BorderType.BottomLine,
            RowBorder:=BorderType.BottomLine
        )

        With section.NewColumn(100,
            rowHeight:=30
        )
            .AddItem("Invoice No:", SalesOrder_Report.Fields.SALESORDERNOTEXT)
            .AddItem("Invoice Date:", SalesOrder_Report.Fields.INVOICEDATE, format:="{0:ddd dd MMM yyyy}")
            .AddItem("Invoice Due Date:", SalesOrder_Report.Fields.INVOICEDUEDATE, format:="{0:ddd dd MMM yyyy}")
            ' Broking documents show only the number and the two dates, with no client, PO
            ' reference or notes.
            If Not _isBroking Then
                .AddItem("Client:", SalesOrder_Report.Fields.CLIENTNAME)
                .AddItem("Client PO Ref:", SalesOrder_Report.Fields.CLIENTPOREF, isBold:=True)
                .AddItem("Notes:", SalesOrder_Report.Fields.PERSONALMSG, isBold:=True)
            End If
        End With

        ' Casts the integer 1 to SpacerType, so the spacing is whichever SpacerType member has the
        ' underlying value 1.
        _report.AddSection(section, CType(1, SpacerType))

    End Sub

    Private Sub SalesOrder_AddressSection()

        Dim section As ListSection

        section = New ListSection(_report.PageType, _salesOrderCacheItem.Data,
                columnCount:=20,
                RowHeadingBorder:=BorderType.BottomLine,
                RowBorder:=BorderType.BottomLine
            )

        Dim invoiceToColumn As ListSectionColumn = section.NewColumn(100,
                rowHeight:=30,
                startPosV:=220
            )

        ' The deliver-to column is always created, even though broking leaves it without items.
        Dim deliverToColumn As ListSectionColumn = section.NewColumn(80,
                rowHeight:=30
            )

        ' Broking invoices go to the selling client's address and print no delivery address. Other
        ' orders show both the invoice and the delivery address.
        If _isBroking Then
            invoiceToColumn.AddItem("INVOICE TO:", SalesOrder_Report.Fields.SELLINGCLIENTADDRESSTEXT)
        Else
            invoiceToColumn.AddItem("INVOICE TO:", SalesOrder_Report.Fields.INVOICEADDRESSTEXT)
            deliverToColumn.AddItem("DELIVER TO:", SalesOrder_Report.Fields.DELIVERYADDRESSTEXT)
        End If

        _report.AddSection(section, SpacerType.PreBlankLine)

    End Sub

    Private Sub SalesOrderLineGrid()

        Dim gridSection As GridSection

        gridSection = New GridSection(_report.PageType,
                _salesOrderLine_ListCacheItem.Data,
                AbstractBorderType.BottomLine,
                fontSize:=8,
                TotalText:="Total"
            )

        gridSection.AddColumn(SalesOrderLine_List.Fields.PRODUCTINVOICENAME,
            ColumnType.Numeric,
            caption:="Invoice Items",
            options:="")

        ' Qty and Line Price are summed into the totals row labelled "Total". Unit Price has no
        ' summary type, so it is left out of that row.
        gridSection.AddColumn(SalesOrderLine_List.Fields.ITEMQTY,
            ColumnType.Numeric,
            ColumnSummaryType.Sum,
            caption:="Qty",
            options:="",
            width:=80,
            format:="{0:n0}")

        gridSection.AddColumn(SalesOrderLine_List.Fields.ITEMPRICE,
            ColumnType.Numeric,
            caption:="Unit Price",
            options:="",
            width:=80,
            format:="{0:c2}")

        gridSection.AddColumn(SalesOrderLine_List.Fields.LINEPRICE,
            ColumnType.Numeric,
            ColumnSummaryType.Sum,
            caption:="Line Price",
            options:="",
            width:=80,
            format:="{0:c2}")

        _report.AddSection(gridSection, SpacerType.PreBlankLine)

    End Sub

    Private Sub SalesOrderCreditLineGrid()

        Dim gridSection As GridSection

        ' The Or combines two border flags, so this grid gets both a top and a bottom line.
        gridSection = New GridSection(_report.PageType,
                _salesOrderCreditLineCacheItem.Data,
                AbstractBorderType.BottomLine Or AbstractBorderType.TopLine,
                fontSize:=8,
                TotalText:="Total"
            )

        ' The credit summary text can be long, so wrapping is allowed here but not in the invoice
        ' item grid.
        gridSection.AddColumn(SalesOrderCreditLine.Fields.CREDITITEMSUMMARYTEXT,
            ColumnType.Numeric,
            caption:="Credit Items",
            options:="",
            allowTextWrap:=True)

        gridSection.AddColumn(SalesOrderCreditLine.Fields.CREDITITEMQTY,
            ColumnType.Numeric,
            ColumnSummaryType.Sum,
            caption:="Qty Returned",
            options:="",
            width:=90,
            format:="{0:n0}")

        gridSection.AddColumn(SalesOrderCreditLine.Fields.CREDITLINEPRICEEXCVAT,
            ColumnType.Numeric,
            ColumnSummaryType.Sum,
            caption:="Credit Amount Exc VAT",
            options:="",
            width:=90,
            format:="{0:c2}")

        _report.AddSection(gridSection, SpacerType.PreBlankLine)

    End Sub

    Private Sub SalesOrder_DeliveryTotalGrid()

        Dim gridSection As GridSection

        ' Binds the single-row header table, so this grid shows that order's delivery amounts
        ' under a fixed "Delivery Totals" label.
        gridSection = New GridSection(_report.PageType,
                _salesOrderCacheItem.Data, AbstractBorderType.BottomLine,
                fontSize:=8,
                TotalText:="Total"
            )

        ' A static text column prints the same text on each row instead of reading a field.
        gridSection.AddStaticTextColumn(caption:="Delivery:", text:="Delivery Totals", isBold:=True)

        gridSection.AddColumn(SalesOrder_Report.Fields.DELIVERYEXCVAT,
            ColumnType.Numeric,
            caption:="Exc VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        gridSection.AddColumn(SalesOrder_Report.Fields.DELIVERYVAT,
            ColumnType.Numeric,
            caption:="VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        gridSection.AddColumn(SalesOrder_Report.Fields.DELIVERYINCVAT,
            ColumnType.Numeric,
            caption:="Inc VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        _report.AddSection(gridSection, SpacerType.PreBlankLine)

    End Sub


    Private Sub SalesOrder_TotalGrid()

        Dim gridSection As GridSection

        ' Binds the invoice totals dataset, and its TOTALTYPE field supplies the label for each
        ' row under "Invoice Totals".
        gridSection = New GridSection(_report.PageType,
            _salesOrder_InvoiceReportCacheItem.Data,
            AbstractBorderType.BottomLine,
            fontSize:=8,
            TotalText:="Total"
        )

        gridSection.AddColumn(SalesOrder_InvoiceReport.Fields.TOTALTYPE,
            ColumnType.Numeric,
            caption:="Invoice Totals",
            options:="",
            ignorerowlevel:=True)

        gridSection.AddColumn(SalesOrder_InvoiceReport.Fields.EXCVAT,
            ColumnType.Numeric,
            caption:="Exc VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        gridSection.AddColumn(SalesOrder_InvoiceReport.Fields.VAT,
            ColumnType.Numeric,
            caption:="VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        gridSection.AddColumn(SalesOrder_InvoiceReport.Fields.INCVAT,
            ColumnType.Numeric,
            caption:="Inc VAT",
            options:="",
            width:=80,
            format:="{0:c2}",
            ignorerowlevel:=True)

        _report.AddSection(gridSection, SpacerType.PreBlankLine)

    End Sub

    Private Sub PromotionTextSection()

        ' The promotion text comes from the header row and is centred with wrapping, so long text
        ' stays within the page width.
        _report.AddTextSection(_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.PROMOTIONTEXT),
            alignH:=AlignmentH.Centre,
            allowtextwrap:=True,
            addLine:=False)

    End Sub

    Private Sub BankDetailsTextSection()

        Dim bankdetailsText As String

        ' The config row is fetched on each GenerateReport call rather than in the constructor,
        ' and it has the same success and single-row rules as the header.
        Dim configCacheItem As CacheItem = DataLayer.Config.Get()
        If Not configCacheItem.Success Then Throw New CacheItemException(configCacheItem)
        If Not configCacheItem.IsSingleRow Then Throw New CacheItemException(configCacheItem, True)

        ' WW agency sale locations print their own bank details, and the same flag chose their
        ' header and footer.
        If _isWWAgencySaleLocation Then
            bankdetailsText = configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.WWAGENCYBANKDETAILSTEXT)
        Else
            bankdetailsText = configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.BANKDETAILSTEXT)
        End If

        _report.AddTextSection(bankdetailsText,
            alignH:=AlignmentH.Centre,
            addLine:=False,
            lineHeight:=2)

    End Sub

End Class
End Namespace
