' Builds a landscape A4 grid report of stock targets per depot and product from data fetched once,
' at construction. The constructor runs the filtered lookup and throws on failure. GenerateReport
' then creates a report over that data and calls StockTarget_ListGrid, which reads the shared
' _report field to size and attach the single grid section. Four quantity columns get footer
' totals; the two day-count columns do not.
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Structures

Namespace Reports.StockTarget.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Private Variables"

        ''' <summary>
        ''' Set in GenerateReport before StockTarget_ListGrid runs; that method reads it, so calling
        ''' the grid method first would find it Nothing.
        ''' </summary>
        Private _report As CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _defaultStockLocationID As Integer?
        Private ReadOnly _producerID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _supplierID As Integer?

        ''' <summary>
        ''' Filled once by the constructor and reused by every GenerateReport call.
        ''' </summary>
        Private ReadOnly _stockTarget_ListCacheItem As CacheItem

#End Region

#Region "Public Properties"

        Public ReadOnly Property DocumentFileName As String = "Stock Target Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Public Constructors"

        Public Sub New(DBSearchText As String, LocationID As Integer?, DefaultStockLocationID As Integer?, ProducerID As Integer?, ProductID As Integer?, SupplierID As Integer?)
            _dBSearchText = DBSearchText
            _locationID = LocationID
            _defaultStockLocationID = DefaultStockLocationID
            _producerID = ProducerID
            _productID = ProductID
            _supplierID = SupplierID

            ' The two location IDs go in swapped relative to the constructor, default stock
            ' location before location, followed by producer, product and supplier. Keep this
            ' order matched to the lookup's signature when either side changes.
            _stockTarget_ListCacheItem = Helpers.RENNONOR.DataLayer.StockTarget_List.Get(_dBSearchText, _defaultStockLocationID, _locationID, _producerID, _productID, _supplierID)
            ' Construction fails here with the cache item wrapped in the exception, so callers
            ' never hold a report object without data.
            If Not _stockTarget_ListCacheItem.Success Then
                Throw New Structures.CacheItemException(_stockTarget_ListCacheItem)
            End If
        End Sub

#End Region

#Region "Public Functions"

        Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            ' A fresh report is created per call, and StockTarget_ListGrid must follow this line
            ' because it uses _report.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _stockTarget_ListCacheItem.Data)

            StockTarget_ListGrid()

            Return _report
        End Function

#End Region

#Region "Private Subs"

#Region "Stock Tartget Rows"

        Private Sub StockTarget_ListGrid()

            Dim stockTarget_List As New GridSection(_report.PageType, _stockTarget_ListCacheItem.Data,
                                                                AbstractBorderType.All,
                                                                useFilter:=False,
                                                                footer_font_size:=8,
                                                                showRowNumbers:=False)

            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.LOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Depot", itemWidth:=150)
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.PRODUCTFULLNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product", itemWidth:=250)
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.DEFAULTSTOCKLOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Default" & vbCrLf & "Stock Location", itemWidth:=150)
            ' Totalled in the footer, as are the sales, trigger and max target quantities. The
            ' format keeps up to three decimals with separators, so 1234.5 shows as 1,234.5.
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.STOCKQTY, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Depot Stock", itemWidth:=90, formatN:="{0:###,0.###}")
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.LAST90DAYSALESQTY, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Last 90" & vbCrLf & "Days Sales", itemWidth:=90, formatN:="{0:###,0.###}")
            ' n0 rounds to a whole number with thousands separators, e.g. 1234.6 shows as 1,235;
            ' neither day column gets a footer total.
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.SALESDAYS, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Sales Days" & vbCrLf & "In Stock", itemWidth:=90, formatN:="{0:n0}")
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.DAYSSINCELASTSALE, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Days Since" & vbCrLf & "Last Sale", itemWidth:=90, formatN:="{0:n0}")
            ' f0 also rounds to a whole number but adds no separators, so 1234 shows as 1234, not
            ' 1,234 as in the day columns.
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.MINQTY, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Trigger" & vbCrLf & "Qty", itemWidth:=60, formatN:="{0:f0}")
            stockTarget_List.AddColumn(DAL.Silos.StockTarget_List.Fields.MAXQTY, ColumnType.Decimal, ColumnSummaryType.Total, AlignmentH.Right, "Max Target" & vbCrLf & "Qty", itemWidth:=60, formatN:="{0:f0}")


            _report.AddSection(stockTarget_List, SpacerType.Style_Differ)

        End Sub

#End Region

#End Region

    End Class

End Namespace
