' Builds an A4 landscape grid report that shows each product's stock split into age bands, along
' with its cost and value. The constructor stores the product filters and fetches the matching
' rows at once. It throws if that fetch fails, so an instance only exists with data from a
' successful fetch. GenerateReport then builds the report over that data and adds one grid
' section. The grid's quantity and value columns are summed into a Total row.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Reports.AgedStock.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Nullable filters are passed to the fetch unchanged, so a Nothing value reaches it as is.
        ''' </summary>
        Private ReadOnly _productTypeID As Int32?
        Private ReadOnly _producerID As Int32?
        Private ReadOnly _productID As Int32?
        Private ReadOnly _productCategoryID As Int32?
        Private ReadOnly _productSubCategoryID As Int32?
        Private ReadOnly _isOrganic As Boolean
        Private ReadOnly _isBiodynamic As Boolean
        Private ReadOnly _isFineWine As Boolean
        Private ReadOnly _isSparkling As Boolean
        Private ReadOnly _isVegetarian As Boolean
        Private ReadOnly _isVegan As Boolean
        ''' <summary>
        ''' Recreated on every GenerateReport call, so repeated calls return separate reports built
        ''' from the same fetched data.
        ''' </summary>
        Private _report As CloudStreetReport
        ''' <summary>
        ''' Filled once in the constructor and read by both the report root and the grid, so
        ''' generating the report does no further fetching.
        ''' </summary>
        Private ReadOnly _product_AgedStockReportCacheItem As CacheItem
        Public ReadOnly Property DocumentFileName As String = "Aged Stock Report" Implements IReport.DocumentFileName

        Public Sub New(ProductTypeID As Int32?, ProducerID As Int32?, ProductID As Int32?, ProductCategoryID As Int32?, ProductSubCategoryID As Int32?, IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean)

            _productTypeID = ProductTypeID
            _producerID = ProducerID
            _productID = ProductID
            _productCategoryID = ProductCategoryID
            _productSubCategoryID = ProductSubCategoryID
            _isOrganic = IsOrganic
            _isBiodynamic = IsBiodynamic
            _isFineWine = IsFineWine
            _isSparkling = IsSparkling
            _isVegetarian = IsVegetarian
            _isVegan = IsVegan

            'Get Report Data
            _product_AgedStockReportCacheItem = RENNONOR.DataLayer.Product_AgedStockReport.Get(_isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTypeID, _isVegan, _isVegetarian)
            ' Get takes the filters in a different positional order from the constructor. Many
            ' arguments share a type, so moving one would swap filters without a compile error. A
            ' failed fetch throws here rather than later in GenerateReport.
            If (_product_AgedStockReportCacheItem.Success = False) Then Throw New QUAVIRA.Common.Structures.CacheItemException(_product_AgedStockReportCacheItem)

        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' The report root and the grid section below are given the same dataset.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _product_AgedStockReportCacheItem.Data)
            Me.Product_AgedStockReportGrid()

            Return _report

        End Function

        Private Sub Product_AgedStockReportGrid()
            With _report
                Dim gridSection = New GridSection(
                 .PageType, _product_AgedStockReportCacheItem.Data, AbstractBorderType.SolidMini, fontSize:=8, totalsText:="Total"
                )
                ' Text column with no summary type. The numeric columns that follow pass
                ' ColumnSummaryType.Sum to fill the Total row.
                gridSection.AddColumn(Product_AgedStockReport.Fields.PRODUCTFULLNAME, header:="Product", alignment:=AlignmentH.Left, width:=200)
                ' {0:n0} shows whole numbers with group separators, so 1234 shows as 1,234.
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGE30DAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "30 Days", width:=70, format:="{0:n0}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGE60DAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "60 Days", width:=70, format:="{0:n0}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGE90DAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "90 Days", width:=70, format:="{0:n0}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGE120DAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "120 Days", width:=70, format:="{0:n0}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGE365DAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "365 Days", width:=70, format:="{0:n0}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.AGEOLDERDAYS, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "365+ Days", width:=70, format:="{0:n0}")
                ' Unlike the age bands, this format keeps up to three decimals and drops trailing
                ' zeros: 1234.5 shows as 1,234.5 and 12 shows as 12.
                gridSection.AddColumn(Product_AgedStockReport.Fields.STOCKQTY, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "Total Stock", width:=90, format:="{0:###,0.###}")
                ' No summary type is given because adding per-product average prices would not
                ' give a meaningful total. The c2 format shows currency with two decimals.
                gridSection.AddColumn(Product_AgedStockReport.Fields.ITEMCOSTPRICE, ColumnType.Int, alignment:=AlignmentH.Right, header:="Avg Cost Price", width:=90, format:="{0:c2}")
                gridSection.AddColumn(Product_AgedStockReport.Fields.TOTALVALUE, ColumnType.Int, ColumnSummaryType.Sum, AlignmentH.Right, "Total Value", width:=90, format:="{0:c2}")
                .AddSection(gridSection, SpacerType.Large)
            End With
        End Sub

    End Class
End Namespace
