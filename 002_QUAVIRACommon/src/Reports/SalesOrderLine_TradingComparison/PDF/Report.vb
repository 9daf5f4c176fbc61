' Builds an A4 landscape PDF report that compares sales order line trading figures between two
' date ranges, narrowed by client, account manager, sale depot, product classification, product
' tag, producer, product and a set of product flags. The constructor stores every filter and
' straight away runs the comparison query through the data layer, keeping the returned cache item.
' GenerateReport then creates the report over that cached data and adds a header and footer, a
' list of the applied filters and a grid of per-row quantity, sales and margin figures for each
' period. Each call to GenerateReport builds a new report object and replaces the previous one
' held in _report.
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.Reporting.Constants
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Helpers.RENNONOR.PDF
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Sections

Namespace Reports.SalesOrderLine_TradingComparison.PDF
''' <summary>
''' Callers reach the file name and the finished report only through the IReport members, so the
''' filter values are fixed once the constructor returns.
''' </summary>
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Assigned only in GenerateReport, and the three private section builders dereference it, so
    ''' those builders must only run after GenerateReport has created the report.
    ''' </summary>
    Private _report As CloudStreetReport

    ''' <summary>
    ''' The "1" and "2" date pairs are the two periods whose figures sit side by side in the grid's
    ''' "1" and "2" columns; an unset date stays Nothing and is passed on as Nothing to both the
    ''' query and the filter list.
    ''' </summary>
    Private ReadOnly _fromDate1 As Nullable(Of Date)
    Private ReadOnly _toDate1 As Nullable(Of Date)
    Private ReadOnly _fromDate2 As Nullable(Of Date)
    Private ReadOnly _toDate2 As Nullable(Of Date)
    ''' <summary>
    ''' Each filter comes as a pair: the ID goes into the data query, while the matching name is
    ''' used only to label that filter in the report's filter list.
    ''' </summary>
    Private ReadOnly _clientTypeID_ClientTypeName As String
    Private ReadOnly _clientTypeID As Nullable(Of Integer)
    Private ReadOnly _clientID_ClientName As String
    Private ReadOnly _clientID As Nullable(Of Integer)
    Private ReadOnly _accountManagerUID_DisplayName As String
    Private ReadOnly _accountManagerUID As Nullable(Of Integer)
    Private ReadOnly _filterSaleLocationID_LocationName As String
    Private ReadOnly _filterSaleLocationID As Nullable(Of Integer)
    Private ReadOnly _productTypeID_ProductTypeName As String
    Private ReadOnly _productTypeID As Nullable(Of Integer)
    Private ReadOnly _productCategoryID_ProductCategoryName As String
    Private ReadOnly _productCategoryID As Nullable(Of Integer)
    Private ReadOnly _productSubCategoryID_ProductSubCategoryName As String
    Private ReadOnly _productSubCategoryID As Nullable(Of Integer)
    ''' <summary>
    ''' The Boolean flags are passed unchanged both to the data query and to the filter list
    ''' section.
    ''' </summary>
    Private ReadOnly _isOrganic As Boolean
    Private ReadOnly _isBiodynamic As Boolean
    Private ReadOnly _isFineWine As Boolean
    Private ReadOnly _isSparkling As Boolean
    Private ReadOnly _isVegetarian As Boolean
    Private ReadOnly _isVegan As Boolean
    Private ReadOnly _isAgency As Boolean
    Private ReadOnly _isVindies As Boolean
    Private ReadOnly _isAgencyOrVindies As Boolean
    Private ReadOnly _isNotAgencyAndNotVindies As Boolean
    Private ReadOnly _productTagID_ProductTagName As String
    Private ReadOnly _productTagID As Nullable(Of Integer)
    Private ReadOnly _producerID_ProducerName As String
    Private ReadOnly _producerID As Nullable(Of Integer)
    Private ReadOnly _productID_ProductFullName As String
    Private ReadOnly _productID As Nullable(Of Integer)
    ''' <summary>
    ''' Holds the result of the only data fetch, which the constructor makes; its Data backs both
    ''' the report itself and the grid section.
    ''' </summary>
    Private ReadOnly _salesOrderLine_TradingComparisonCacheItem As CacheItem

    ''' <summary>
    ''' Because the query runs here, building an instance already costs a database round trip, and
    ''' any exception from the data layer surfaces from this constructor rather than from
    ''' GenerateReport.
    ''' </summary>
    Public Sub New(
        FromDate1 As Nullable(Of Date),
        ToDate1 As Nullable(Of Date),
        FromDate2 As Nullable(Of Date),
        ToDate2 As Nullable(Of Date),
        ClientTypeID_ClientTypeName As String, ClientTypeID As Nullable(Of Integer),
        ClientID_ClientName As String, ClientID As Nullable(Of Integer),
        AccountManagerUID_DisplayName As String, AccountManagerUID As Nullable(Of Integer),
        FilterSaleLocationID_LocationName As String, FilterSaleLocationID As Nullable(Of Integer),
        ProductTypeID_ProductTypeName As String, ProductTypeID As Nullable(Of Integer),
        ProductCategoryID_ProductCategoryName As String, ProductCategoryID As Nullable(Of Integer),
        ProductSubCategoryID_ProductSubCategoryName As String, ProductSubCategoryID As Nullable(Of Integer),
        IsOrganic As Boolean,
        IsBiodynamic As Boolean,
        IsFineWine As Boolean,
        IsSparkling As Boolean,
        IsVegetarian As Boolean,
        IsVegan As Boolean,
        IsAgency As Boolean,
        IsVindies As Boolean,
        IsAgencyOrVindies As Boolean,
        IsNotAgencyAndNotVindies As Boolean,
        ProductTagID_ProductTagName As String, ProductTagID As Nullable(Of Integer),
        ProducerID_ProducerName As String, ProducerID As Nullable(Of Integer),
        ProductID_ProductFullName As String, ProductID As Nullable(Of Integer))


        _fromDate1 = FromDate1
        _toDate1 = ToDate1
        _fromDate2 = FromDate2
        _toDate2 = ToDate2
        _clientTypeID_ClientTypeName = ClientTypeID_ClientTypeName
        _clientTypeID = ClientTypeID
        _clientID_ClientName = ClientID_ClientName
        _clientID = ClientID
        _accountManagerUID_DisplayName = AccountManagerUID_DisplayName
        _accountManagerUID = AccountManagerUID
        _filterSaleLocationID_LocationName = FilterSaleLocationID_LocationName
        _filterSaleLocationID = FilterSaleLocationID
        _productTypeID_ProductTypeName = ProductTypeID_ProductTypeName
        _productTypeID = ProductTypeID
        _productCategoryID_ProductCategoryName = ProductCategoryID_ProductCategoryName
        _productCategoryID = ProductCategoryID
        _productSubCategoryID_ProductSubCategoryName = ProductSubCategoryID_ProductSubCategoryName
        _productSubCategoryID = ProductSubCategoryID
        _isOrganic = IsOrganic
        _isBiodynamic = IsBiodynamic
        _isFineWine = IsFineWine
        _isSparkling = IsSparkling
        _isVegetarian = IsVegetarian
        _isVegan = IsVegan
        _isAgency = IsAgency
        _isVindies = IsVindies
        _isAgencyOrVindies = IsAgencyOrVindies
        _isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        _productTagID_ProductTagName = ProductTagID_ProductTagName
        _productTagID = ProductTagID
        _producerID_ProducerName = ProducerID_ProducerName
        _producerID = ProducerID
        _productID_ProductFullName = ProductID_ProductFullName
        _productID = ProductID

        ' Arguments are positional and follow Get's own order (both from dates, then both to
        ' dates, then the remaining filters), which differs from the constructor's parameter
        ' order; match Get's signature rather than the field order when adding or moving a filter.
        _salesOrderLine_TradingComparisonCacheItem = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.Get(_fromDate1, _fromDate2, _toDate1, _toDate2, _accountManagerUID, _clientID, _clientTypeID, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _producerID, _filterSaleLocationID, _isAgency, _isVegan, _isVegetarian, _isVindies, _isAgencyOrVindies, _isNotAgencyAndNotVindies)
    End Sub

    ''' <summary>
    ''' Used both as the header title and as the document file name, so renaming it changes both.
    ''' </summary>
    Private Const REPORT_TITLE As String = "Trading Comparison Report"

    ''' <summary>
    ''' Initialised once from the constant, so the file name is the same whatever filters are
    ''' chosen.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = REPORT_TITLE Implements IReport.DocumentFileName
    ''' <summary>
    ''' The data must already be loaded by the constructor, since the report is built straight from
    ''' the cache item's Data; the sections are then added in this order: header and footer,
    ''' filters, grid.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        _report = New CloudStreetReport(PageTypes.A4_Landscape, _salesOrderLine_TradingComparisonCacheItem.Data)
        HeaderFooterSection()
        FilterSection()
        SalesOrderLine_TradingComparisonGrid()

        Return _report
    End Function

    Private Sub HeaderFooterSection()
        ' The numeric, Nothing and False arguments are passed to Common.GenericHeader by position,
        ' so check them against its signature before changing any one of them.
        _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, 13, Nothing, 10, Nothing, 9, 200, Nothing, 9, False))
        _report.AddFooterSection(Common.GenericFooter(Nothing))
    End Sub

    Private Sub FilterSection()
        ' Date filters use the overload that takes only the value and a Boolean, while the ID
        ' filters below use the overload that also takes the display name.
        _report.AddFilterListSection("1st From Date", _fromDate1, False)
        _report.AddFilterListSection("1st To Date", _toDate1, False)
        _report.AddFilterListSection("2nd From Date", _fromDate2, False)
        _report.AddFilterListSection("2nd To Date", _toDate2, False)
        _report.AddFilterListSection("Client Type", _clientTypeID, _clientTypeID_ClientTypeName, False)
        _report.AddFilterListSection("Client", _clientID, _clientID_ClientName, False)
        _report.AddFilterListSection("Account Manager", _accountManagerUID, _accountManagerUID_DisplayName, False)
        _report.AddFilterListSection("Sale Depot", _filterSaleLocationID, _filterSaleLocationID_LocationName, False)
        _report.AddFilterListSection("Product Type", _productTypeID, _productTypeID_ProductTypeName, False)
        _report.AddFilterListSection("Product Category", _productCategoryID, _productCategoryID_ProductCategoryName, False)
        _report.AddFilterListSection("Product Sub Category", _productSubCategoryID, _productSubCategoryID_ProductSubCategoryName, False)
        _report.AddFilterListSection("Organic?", _isOrganic, False)
        _report.AddFilterListSection("Biodynamic?", _isBiodynamic, False)
        _report.AddFilterListSection("Fine Wine?", _isFineWine, False)
        _report.AddFilterListSection("Sparkling?", _isSparkling, False)
        _report.AddFilterListSection("Vegetarian?", _isVegetarian, False)
        _report.AddFilterListSection("Vegan?", _isVegan, False)
        _report.AddFilterListSection("Agency?", _isAgency, False)
        _report.AddFilterListSection("Vindies?", _isVindies, False)
        _report.AddFilterListSection("Agency Or Vindies?", _isAgencyOrVindies, False)
        ' The field means "not agency and not vindies", which equals "not (agency or vindies)", so
        ' the label reads in that grouped sense.
        _report.AddFilterListSection("Not Agency Or Vindies?", _isNotAgencyAndNotVindies, False)
        _report.AddFilterListSection("Product Tag", _productTagID, _productTagID_ProductTagName, False)
        _report.AddFilterListSection("Producer", _producerID, _producerID_ProducerName, False)
        _report.AddFilterListSection("Product", _productID, _productID_ProductFullName, False)
    End Sub


    Private Sub SalesOrderLine_TradingComparisonGrid()

        ' The grid takes the report's PageType so its layout matches the A4 landscape page, and it
        ' reads the same Data as the report; the other settings, including "Total", are positional
        ' and should be checked against the GridSection constructor.
        Dim gridSection As New GridSection(_report.PageType, _salesOrderLine_TradingComparisonCacheItem.Data, AbstractBorderType.None, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

        ' The five text columns take 120 + 90 + 140 + 120 + 65 = 535 width units and the six
        ' numeric columns take 50 + 50 + 75 × 4 = 400, so 935 in all; any column widened or added
        ' must fit within that landscape page.
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.PRODUCTFULLNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.CLIENTTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Client Type", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.CLIENTNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Buying Client", "", Nothing, 140, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.SALELOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Sale Depot", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.STOCKTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Stock Type", "", Nothing, 65, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' Quantity columns are Decimal and summed; the "###,0.###" format adds group separators
        ' and shows up to three decimals without trailing zeros, so 1234.5 shows as "1,234.5" and
        ' zero still shows as "0".
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALQTY, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Qty 1", "", Nothing, 50, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALQTY, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Qty 2", "", Nothing, 50, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' The "c2" format renders currency with two decimals in the current culture's symbol, and
        ' vbNewLine splits the header over two lines so the 75-wide column stays narrow.
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALSALES, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Sales 1" & vbNewLine & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALSALES, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Sales 2" & vbNewLine & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' Margin columns are summed like sales, so the total row gives the sum of per-row margins
        ' for each period rather than a margin recomputed from the totals.
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALMARGIN, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Margin 1", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        gridSection.AddColumn(Global.QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALMARGIN, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Margin 2", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' A one-line spacer is added together with the grid as the last section of the report.
        _report.AddSection(gridSection, SpacerType.OneLine)

    End Sub

End Class
End Namespace
