' Builds an A4 landscape grid report of stock rows, filtered by product, producer, location and
' stock type IDs, attribute flags and selling-price presence. The constructor stores the filters
' and fetches the rows at once through Movement_WineSearcherReport.Get, throwing
' CacheItemException if that fetch fails, so any instance that finishes construction holds a
' successful cache item. GenerateReport wraps that data in a new CloudStreetReport, then calls
' Movement_WineSearcherReportGrid to describe the columns as one grid section. The grid method
' depends on GenerateReport having assigned _report first, since it reads the page type from it
' and adds the section to it.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Rendering
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace Reports.WineSearcher.Excel


Public Class Report : Implements CloudStreet.Reporting.Interfaces.IReport
    ''' <summary>
    ''' Nothing until GenerateReport runs; each call replaces it with a fresh report, so sections
    ''' never pile up across calls.
    ''' </summary>
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

    ''' <summary>
    ''' The filter values are set once in the constructor and passed unchanged to the data call; the
    ''' nullable IDs reach Get without any default being substituted here.
    ''' </summary>
    Private ReadOnly _productTypeID As Nullable(Of Integer)
    Private ReadOnly _productCategoryID As Nullable(Of Integer)
    Private ReadOnly _productSubCategoryID As Nullable(Of Integer)
    Private ReadOnly _isOrganic As Boolean
    Private ReadOnly _isBiodynamic As Boolean
    Private ReadOnly _isFineWine As Boolean
    Private ReadOnly _isSparkling As Boolean
    Private ReadOnly _isVegetarian As Boolean
    Private ReadOnly _isVegan As Boolean
    Private ReadOnly _producerID As Nullable(Of Integer)
    Private ReadOnly _locationID As Nullable(Of Integer)
    Private ReadOnly _productID As Nullable(Of Integer)
    Private ReadOnly _stockTypeID As Nullable(Of Integer)
    Private ReadOnly _hasSellingPrice As Boolean
    Private ReadOnly _hasNoSellingPrice As Boolean

    ''' <summary>
    ''' Holds the result of the single data fetch; its Data feeds both the report and the grid, so
    ''' they always render the same rows.
    ''' </summary>
    Private ReadOnly _movement_WineSearcherReportCacheItem As CacheItem

    Public Sub New(ByVal ProductTypeID As Nullable(Of Integer), ByVal ProductCategoryID As Nullable(Of Integer), ByVal ProductSubCategoryID As Nullable(Of Integer), _
                   ByVal IsOrganic As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsSparkling As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVegan As Boolean, _
                   ByVal ProducerID As Nullable(Of Integer), ByVal LocationID As Nullable(Of Integer), ByVal ProductID As Nullable(Of Integer), ByVal StockTypeID As Nullable(Of Integer), _
                   ByVal HasSellingPrice As Boolean, ByVal HasNoSellingPrice As Boolean)
        _productTypeID = ProductTypeID
        _productCategoryID = ProductCategoryID
        _productSubCategoryID = ProductSubCategoryID
        _isOrganic = IsOrganic
        _isBiodynamic = IsBiodynamic
        _isFineWine = IsFineWine
        _isSparkling = IsSparkling
        _isVegetarian = IsVegetarian
        _isVegan = IsVegan
        _producerID = ProducerID
        _locationID = LocationID
        _productID = ProductID
        _stockTypeID = StockTypeID
        _hasSellingPrice = HasSellingPrice
        _hasNoSellingPrice = HasNoSellingPrice

        ' The argument order follows Get's parameters, not the constructor's; many arguments share
        ' a type (eight Booleans, six nullable Integers), so swapping two would still compile but
        ' would filter on the wrong criterion.
        _movement_WineSearcherReportCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.Get(_hasNoSellingPrice, _hasSellingPrice, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _locationID, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTypeID, _stockTypeID, _isVegan, _isVegetarian)

        ' Failing here makes a bad fetch surface when the report object is built, before any
        ' rendering is attempted.
        If Not _movement_WineSearcherReportCacheItem.Success Then Throw New CacheItemException(_movement_WineSearcherReportCacheItem, False, False)

    End Sub

    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
        ' The page type chosen here is read back by the grid through _report.PageType, so changing
        ' it also changes the grid's layout basis.
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(PageTypes.A4_Landscape, _movement_WineSearcherReportCacheItem.Data)
        ' Must come after _report is assigned, because the grid method dereferences it.
        Movement_WineSearcherReportGrid()

        Return _report
    End Function

    ''' <summary>
    ''' A fixed name; none of the filter values are reflected in it.
    ''' </summary>
    ReadOnly Property DocumentFileName() As String = "Wine Searcher Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
    Private Sub Movement_WineSearcherReportGrid()
        ' The grid binds to the same Data as the report and draws only a bottom border under the
        ' header; columns appear in the order they are added below.
        Dim Grid As New GridSection(_report.PageType, _movement_WineSearcherReportCacheItem.Data, AbstractBorderType.BottomHeaderOnly, False, 8, False, , False, False, "Total")

        ' "{0:f0}" prints no decimals, e.g. 1234.0 shows as "1234" with no group separator; vbCrLf
        ' splits the header over two lines.
        Grid.AddColumn(Movement_WineSearcherReport.Fields.PRODUCTNO, ColumnType.Integer, , AlignmentH.Center, "Product" & vbCrLf & "No", , , 60, , , "{0:f0}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.PRODUCTTYPENAME, ColumnType.String, , AlignmentH.Left, "Product Type", , , 90)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.PRODUCERNAME, ColumnType.String, , AlignmentH.Left, "Producer", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.PRODUCTNAME, ColumnType.String, , AlignmentH.Left, "Product", , , 120)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VINTAGE, ColumnType.Integer, , AlignmentH.Center, "Vintage", , , 60, , , "{0:f0}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.COLOURNAME, ColumnType.String, , AlignmentH.Left, "Colour", , , 90)
        ' Volume and the other descriptive fields are String columns, so they are shown as stored
        ' and not formatted or summed.
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VOLUME, ColumnType.String, , AlignmentH.Left, "Volume", , , 90)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.STRENGTH, ColumnType.String, , AlignmentH.Left, "Strength", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.LONGTASTINGNOTE, ColumnType.String, , AlignmentH.Left, "LongTastingNote", , , 90)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.SHORTTASTINGNOTE, ColumnType.String, , AlignmentH.Left, "Short Tasting Note", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VARIETY1, ColumnType.String, , AlignmentH.Left, "Variety 1", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VARIETY2, ColumnType.String, , AlignmentH.Left, "Variety 2", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VARIETY3, ColumnType.String, , AlignmentH.Left, "Variety 3", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VARIETY4, ColumnType.String, , AlignmentH.Left, "Variety 4", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.VARIETY5, ColumnType.String, , AlignmentH.Left, "Variety 5", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.CONTINENT, ColumnType.String, , AlignmentH.Left, "Continent", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.COUNTRY, ColumnType.String, , AlignmentH.Left, "Country", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.REGION, ColumnType.String, , AlignmentH.Left, "Region", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.SUBREGION, ColumnType.String, , AlignmentH.Left, "Sub Region", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.SUBSUBREGION, ColumnType.String, , AlignmentH.Left, "Sub-Sub Region", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.LOCATIONNAME, ColumnType.String, , AlignmentH.Left, "Depot", , , 150)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.STOCKTYPENAME, ColumnType.String, , AlignmentH.Left, "Stock Type", , , 90)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.ROTATIONNO, ColumnType.String, , AlignmentH.Left, "Rotation No", , , 90)
        Grid.AddColumn(Movement_WineSearcherReport.Fields.CASESIZE, ColumnType.String, , AlignmentH.Left, "Case Size", , , 90)
        ' "{0:n0}" adds group separators and no decimals, e.g. 1200 shows as "1,200".
        Grid.AddColumn(Movement_WineSearcherReport.Fields.BOTTLESPERCASE, ColumnType.Integer, , AlignmentH.Center, "Bottles" & vbCrLf & "Per Case", , , 60, , , "{0:n0}")
        ' "{0:###,0.###}" groups thousands and shows up to three decimals with trailing zeros
        ' dropped, e.g. 1234.5 shows as "1,234.5" and 6 as "6".
        Grid.AddColumn(Movement_WineSearcherReport.Fields.NOOFBOTTLES, ColumnType.Integer, , AlignmentH.Center, "No of Bottles", , , 90, , , "{0:###,0.###}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.NOOFCASES, ColumnType.Integer, , AlignmentH.Center, "No of Cases", , , 90, , , "{0:###,0.###}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.COSTPRICEPERBOTTLE, ColumnType.Integer, , AlignmentH.Center, "Cost" & vbCrLf & "Per Bottle", , , 90, , , "{0:###,0.###}")
        ' "{0:c2}" uses the current culture's currency symbol with two decimals, e.g. 45.5 becomes
        ' a currency string ending in "45.50".
        Grid.AddColumn(Movement_WineSearcherReport.Fields.COSTPRICEPERCASE, ColumnType.Integer, , AlignmentH.Center, "Cost" & vbCrLf & "Per Case", , , 90, , , "{0:c2}")
        ' This column and Total Selling Value are the only ones given ColumnSummaryType.Sum, so
        ' they alone are totalled in the summary.
        Grid.AddColumn(Movement_WineSearcherReport.Fields.TOTALCOSTVALUE, ColumnType.Integer, ColumnSummaryType.Sum, AlignmentH.Center, "Total Cost" & vbCrLf & "Value", , , 90, , , "{0:c2}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.RRP, ColumnType.Integer, , AlignmentH.Center, "RRP", , , 90, , , "{0:c2}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.SELLINGPRICEPERBOTTLE, ColumnType.Integer, , AlignmentH.Center, "Selling Price" & vbCrLf & "Per Bottle", , , 90, , , "{0:c2}")
        Grid.AddColumn(Movement_WineSearcherReport.Fields.SELLINGPRICEPERCASE, ColumnType.Integer, , AlignmentH.Center, "Selling Price" & vbCrLf & "Per Case", , , 90, , , "{0:c2}")
        ' Summed like Total Cost Value, so the two totals can be compared side by side.
        Grid.AddColumn(Movement_WineSearcherReport.Fields.TOTALSELLINGVALUE, ColumnType.Integer, ColumnSummaryType.Sum, AlignmentH.Center, "Total Selling" & vbCrLf & "Value", , , 90, , , "{0:c2}")

        ' Added only after every column is defined, so the section is complete when the report
        ' receives it.
        _report.AddSection(Grid)
    End Sub
End Class


End Namespace
