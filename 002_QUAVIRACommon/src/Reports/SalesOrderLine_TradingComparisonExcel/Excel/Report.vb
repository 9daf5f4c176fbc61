' Builds an A4 landscape grid report that sets quantity, sales and margin figures from two date
' ranges side by side, filtered by client, product, sale location and product attribute flags. The
' constructor stores every filter and fetches the data through the data layer straight away. It
' throws if that fetch did not succeed, so a constructed instance always holds successful data.
' GenerateReport then wraps that data in a new report and calls
' SalesOrderLine_TradingComparisonGrid, which adds the single grid section of text and totalled
' numeric columns.
#Region " Imports "

Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures


#End Region

Namespace Reports.SalesOrderLine_TradingComparisonExcel.Excel
    Public Class Report
        Implements IReport

#Region " Fields - At Class Level "

        ''' <summary>
        ''' Nothing until GenerateReport runs, which replaces it on every call; the grid builder
        ''' reads its PageType, so it must be set before the grid is built.
        ''' </summary>
        Private _report As CloudStreetReport

#End Region

#Region " Properties "

        ''' <summary>
        ''' Fixed name returned through IReport regardless of which filters or dates were chosen.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "TradingComparisonExcel Report" Implements IReport.DocumentFileName

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Nullable IDs and dates are kept exactly as passed, and the booleans as flags; in the
        ''' shown code they are read only once, by the data fetch in the constructor.
        ''' </summary>
        Private ReadOnly _fromDate1 As Date?
        Private ReadOnly _toDate1 As Date?
        Private ReadOnly _fromDate2 As Date?
        Private ReadOnly _toDate2 As Date?
        Private ReadOnly _clientTypeID As Integer?
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _accountManagerUID As Integer?
        Private ReadOnly _filterSaleLocationID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productCategoryID As Integer?
        Private ReadOnly _productSubCategoryID As Integer?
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
        Private ReadOnly _productTagID As Integer?
        Private ReadOnly _producerID As Integer?
        Private ReadOnly _productID As Integer?
        ''' <summary>
        ''' Result of the constructor's fetch; its Data feeds both the report and the grid section,
        ''' so both see the same rows.
        ''' </summary>
        Private ReadOnly _salesOrderLine_TradingComparisonCacheItem As CacheItem

        Public Sub New(FromDate1 As Date?, ToDate1 As Date?, FromDate2 As Date?, ToDate2 As Date?, ClientTypeID As Integer?, ClientID As Integer?, AccountManagerUID As Integer?, FilterSaleLocationID As Integer?, ProductTypeID As Integer?, ProductCategoryID As Integer?, ProductSubCategoryID As Integer?, IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean, IsAgency As Boolean, IsVindies As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean, ProductTagID As Integer?, ProducerID As Integer?, ProductID As Integer?)
            _fromDate1 = FromDate1
            _toDate1 = ToDate1
            _fromDate2 = FromDate2
            _toDate2 = ToDate2
            _clientTypeID = ClientTypeID
            _clientID = ClientID
            _accountManagerUID = AccountManagerUID
            _filterSaleLocationID = FilterSaleLocationID
            _productTypeID = ProductTypeID
            _productCategoryID = ProductCategoryID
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
            _productTagID = ProductTagID
            _producerID = ProducerID
            _productID = ProductID

            ' Get lists its parameters in its own order (the dates as from1, from2, to1, to2, then
            ' the filters), not the constructor's order, so any new or moved argument must be
            ' matched to Get's position rather than copied from the constructor.
            _salesOrderLine_TradingComparisonCacheItem = DataLayer.SalesOrderLine_TradingComparison.Get(_fromDate1, _fromDate2, _toDate1, _toDate2, _accountManagerUID, _clientID, _clientTypeID, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _producerID, _filterSaleLocationID, _isAgency, _isVegan, _isVegetarian, _isVindies, _isAgencyOrVindies, _isNotAgencyAndNotVindies)
            ' Failing here means a report is never built over an unsuccessful fetch; the exception
            ' carries the cache item itself for the caller.
            If Not _salesOrderLine_TradingComparisonCacheItem.Success Then
                Throw New CacheItemException(_salesOrderLine_TradingComparisonCacheItem, False, False)
            End If

        End Sub

#End Region

#Region " Public Sub"

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            'create report
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _salesOrderLine_TradingComparisonCacheItem.Data)

            ' Must run after _report is assigned, because the grid takes its page type from
            ' _report.
            SalesOrderLine_TradingComparisonGrid()

            'return
            Return _report
        End Function

#End Region

#Region " Private Sub "

        Private Sub SalesOrderLine_TradingComparisonGrid()
            ' The grid binds to the same Data as the report, with borders on all cells, and passes
            ' "Total" as its label text.
            Dim gridSection As New GridSection(_report.PageType, _salesOrderLine_TradingComparisonCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")

            ' Five left-aligned text columns with no summary; their widths add up to 535 (120 + 90
            ' + 140 + 120 + 65).
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.PRODUCTFULLNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, 120)
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.CLIENTTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Client Type", "", Nothing, 90)
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.CLIENTNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Buying Client", "", Nothing, 140)
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.SALELOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Sale Depot", "", Nothing, 120)
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.STOCKTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Stock Type", "", Nothing, 65)

            ' Quantities are right-aligned and totalled; the format groups thousands and shows up
            ' to three decimals only when present, so 1234.5 renders as "1,234.5" and 1000 as
            ' "1,000".
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALQTY, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Qty 1", "", Nothing, 50, Nothing, Nothing, "{0:###,0.###}")
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALQTY, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Qty 2", "", Nothing, 50, Nothing, Nothing, "{0:###,0.###}")
            ' The "c2" format shows a currency value with two decimals using the current culture's
            ' symbol, and vbCrLf breaks the header onto a second line reading "Exc VAT".
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALSALES, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Sales 1" & vbCrLf & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}")
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALSALES, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Sales 2" & vbCrLf & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}")
            ' Margin columns use the same currency format and totalling as the sales columns,
            ' pairing the DATE1 and DATE2 fields under the 1 and 2 suffixes.
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE1TOTALMARGIN, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Margin 1", "", Nothing, 75, Nothing, Nothing, "{0:c2}")
            gridSection.AddColumn(DAL.Silos.SalesOrderLine_TradingComparison.Fields.DATE2TOTALMARGIN, ColumnType.Integer, ColumnSummaryType.Total, AlignmentH.Right, "Margin 2", "", Nothing, 75, Nothing, Nothing, "{0:c2}")
            ' The grid is the report's only section; the spacer is placed below it.
            _report.AddSection(gridSection, SpacerType.BelowItem)
        End Sub

#End Region
    End Class
End Namespace
