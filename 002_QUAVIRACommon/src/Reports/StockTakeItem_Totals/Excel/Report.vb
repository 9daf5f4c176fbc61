' Builds a landscape A4 grid report of stocktake item totals from data fetched once, when the
' object is constructed. The constructor runs the filtered lookup and throws if it did not
' succeed, so an existing instance always holds data. GenerateReport then creates a report over
' that data and calls StocktakeItem_TotalsGrid. That method reads the shared _report field,
' defines the columns and attaches the grid as the report's single section.
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Structures

Namespace Reports.StockTakeItem_Totals.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Private Variables"

        ''' <summary>
        ''' Assigned only in GenerateReport, and StocktakeItem_TotalsGrid reads its page type and
        ''' adds its section to it, so the grid method must run after that assignment.
        ''' </summary>
        Private _report As CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _productID As Integer?
        Private ReadOnly _isNotEmptyLocation As Boolean
        Private ReadOnly _stocktakeID As Integer?
        Private ReadOnly _isNotAsPlanned As Boolean

        ''' <summary>
        ''' Fetched once in the constructor, so repeated GenerateReport calls reuse the same rows
        ''' instead of querying again.
        ''' </summary>
        Private ReadOnly _stocktakeItem_TotalsCacheItem As CacheItem

#End Region

#Region "Public Properties"

        Public ReadOnly Property DocumentFileName As String = "Stocktake Totals Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Public Constructors"

        Public Sub New(DBSearchText As String, ProductID As Integer?, IsNotEmptyLocation As Boolean, StocktakeID As Integer?, IsNotAsPlanned As Boolean)
            _dBSearchText = DBSearchText
            _productID = ProductID
            _isNotEmptyLocation = IsNotEmptyLocation
            _stocktakeID = StocktakeID
            _isNotAsPlanned = IsNotAsPlanned

            ' The filters go in a different order from the constructor's parameters: search text,
            ' as-planned flag, empty-location flag, product, stocktake. Any change to either
            ' signature must keep this mapping in step.
            _stocktakeItem_TotalsCacheItem = Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.Get(_dBSearchText, _isNotAsPlanned, _isNotEmptyLocation, _productID, _stocktakeID)
            ' A failed fetch stops construction here, wrapping the cache item in the exception, so
            ' no report object exists without data.
            If Not _stocktakeItem_TotalsCacheItem.Success Then
                Throw New Structures.CacheItemException(_stocktakeItem_TotalsCacheItem)
            End If
        End Sub

#End Region

#Region "Public Functions"

        Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            ' A new report is built on every call, so two calls give two independent reports
            ' rather than one report with a repeated grid.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _stocktakeItem_TotalsCacheItem.Data)

            StocktakeItem_TotalsGrid()

            Return _report
        End Function

#End Region

#Region "Private Subs"

#Region "Stocktake Rows"

        Private Sub StocktakeItem_TotalsGrid()

            Dim stocktakeItem_Totals As New GridSection(_report.PageType, _stocktakeItem_TotalsCacheItem.Data,
                                                                AbstractBorderType.All,
                                                                useFilter:=False,
                                                                footer_font_size:=8,
                                                                showRowNumbers:=False)

            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.PRODUCTFULLNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product")
            ' Shows up to three decimals, drops trailing zeros and adds thousands separators:
            ' 1234.5 shows as 1,234.5 and 1234 as 1,234.
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.ACTUALITEMQTY, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Total Actual" & vbCrLf & "Item Qty", itemWidth:=90, formatN:="{0:###,0.###}")
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.EXPECTEDITEMQTY, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Total Exp" & vbCrLf & "Item Qty", itemWidth:=90, formatN:="{0:###,0.###}")
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Total Diff" & vbCrLf & "Item Qty", itemWidth:=90, formatN:="{0:###,0.###}")
            ' c2 formats as currency in the current culture with two decimals, so 12.5 shows as
            ' 12.50 with that culture's symbol.
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.ITEMCOSTPRICE, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Item" & vbCrLf & "Value", itemWidth:=90, formatN:="{0:c2}")
            ' Only this column and the difference column below carry a footer total; the quantity
            ' and per-item value columns have none.
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.LINECOSTPRICE, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Total" & vbCrLf & "Value", itemWidth:=90, formatN:="{0:c2}")
            stocktakeItem_Totals.AddColumn(DAL.Silos.StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Total" & vbCrLf & "Difference", itemWidth:=90, formatN:="{0:c2}")

            _report.AddSection(stocktakeItem_Totals, SpacerType.Style_Differ)

        End Sub

#End Region

#End Region

    End Class

End Namespace
