' Produces a stocktake item listing as one grid on an A4 landscape page. The constructor records
' the search text and filters and fetches the matching stocktake items straight away, throwing if
' the fetch fails. GenerateReport wraps those rows in a new report, and StocktakeItem_ListGrid
' adds a single grid of product, location, quantity and count columns.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Reports.StockTakeItem.Excel

    Public Class Report
        Implements IReport

#Region "Variables"

        Private _report As CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _stockLocationID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _isNotEmptyLocation As Boolean
        Private ReadOnly _stocktakeID As Integer?
        Private ReadOnly _isNotAsPlanned As Boolean

        ''' <summary>
        ''' Holds the fetched rows and status. Success is checked in the constructor before
        ''' GenerateReport or the grid method read Data.
        ''' </summary>
        Private ReadOnly _stocktakeItem_ListCacheItem As CacheItem

#End Region

#Region "Properties"

        Public ReadOnly Property DocumentFileName() As String = "Stocktake Report" Implements IReport.DocumentFileName

#End Region

#Region "Constructor"

        Public Sub New(DBSearchText As String, StockLocationID As Integer?, ProductID As Integer?, IsNotEmptyLocation As Boolean, StocktakeID As Integer?, IsNotAsPlanned As Boolean)

            _dBSearchText = DBSearchText
            _stockLocationID = StockLocationID
            _productID = ProductID
            _isNotEmptyLocation = IsNotEmptyLocation
            _stocktakeID = StocktakeID
            _isNotAsPlanned = IsNotAsPlanned

            ' The second data-layer argument is always Nothing here, so this report cannot narrow
            ' results by it. The remaining filters are passed in the data layer's order, not the
            ' constructor's.
            _stocktakeItem_ListCacheItem = Helpers.RENNONOR.DataLayer.StocktakeItem_List.Get(_dBSearchText, Nothing, _isNotAsPlanned, _isNotEmptyLocation, _productID, _stockLocationID, _stocktakeID)
            ' A failure is reported at construction as a CacheItemException carrying the failed
            ' item.
            If Not _stocktakeItem_ListCacheItem.Success Then Throw New CacheItemException(_stocktakeItem_ListCacheItem)

        End Sub

#End Region

#Region "Report Methods"

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' Each call rebuilds the report from the rows fetched once in the constructor.
            ' StocktakeItem_ListGrid must run after this assignment because it reads _report.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _stocktakeItem_ListCacheItem.Data)
            StocktakeItem_ListGrid()

            Return _report
        End Function

#End Region

#Region "Report Section Methods"

        Private Sub StocktakeItem_ListGrid()
            Dim section = New GridSection(_report.PageType, _stocktakeItem_ListCacheItem.Data, AbstractBorderType.Full_Strip_Bold, False, 8, False)
            ' The first two columns pass only a header, so width and format fall back to the
            ' method's default arguments.
            section.AddColumn(StocktakeItem_List.Fields.PRODUCTFULLNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Product")
            section.AddColumn(StocktakeItem_List.Fields.STOCKLOCATIONNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Stock" + vbCrLf + "Location")
            ' Actual quantity uses n0, which rounds to a whole number with the culture's group
            ' separators, so 1234.6 shows as 1,235. The expected and difference columns keep up to
            ' three decimals, so 1234.5 shows as 1,234.5. No column in this grid carries a total.
            section.AddColumn(StocktakeItem_List.Fields.ACTUALITEMQTY, ColumnType.Numeric, ColumnSummaryType.Nothing, AlignmentH.Right, "Actual" + vbCrLf + "Item Qty", "", autoSizeWidth:=70, formatString:="{0:n0}")
            section.AddColumn(StocktakeItem_List.Fields.EXPECTEDITEMQTY, ColumnType.Numeric, ColumnSummaryType.Nothing, AlignmentH.Right, "Exp" + vbCrLf + "Item Qty", "", autoSizeWidth:=70, formatString:="{0:###,0.###}")
            section.AddColumn(StocktakeItem_List.Fields.ITEMQTYDIFFERENCE, ColumnType.Numeric, ColumnSummaryType.Nothing, AlignmentH.Right, "Diff" + vbCrLf + "Item Qty", "", autoSizeWidth:=70, formatString:="{0:###,0.###}")
            section.AddColumn(StocktakeItem_List.Fields.COUNTBYINITIALS, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Count By", "", autoSizeWidth:=70)
            ' Count time shows a two-digit day, abbreviated month name, four-digit year and
            ' 24-hour hours and minutes.
            section.AddColumn(StocktakeItem_List.Fields.COUNTDATETIME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Center, "Count Time", "", autoSizeWidth:=120, formatString:="{0:dd MMM yyyy HH:mm}")

            _report.AddSection(section, SpacerType.None)
        End Sub

#End Region

    End Class

End Namespace
