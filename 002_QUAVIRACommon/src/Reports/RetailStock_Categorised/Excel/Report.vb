' Builds the Retail Stock Categorised report for Excel output from a filtered set of retail stock
' rows. The constructor stores every filter, asks the data layer for the matching
' Movement_RetailStock data straight away, and throws if that load did not succeed, so a Report
' object only exists once its data has loaded. GenerateReport then creates an A4 landscape
' CloudStreetReport over that data and calls Movement_RetailStockGrid. That method reads _report's
' page type, so it needs _report to be assigned first. The grid is the report's only section and
' holds descriptive, price and stock columns, and the three stock quantity columns are summed.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections

Namespace Reports.RetailStock_Categorised.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Nothing until GenerateReport runs, and replaced with a new report on each call;
        ''' Movement_RetailStockGrid dereferences it, so that method must only run after the
        ''' assignment in GenerateReport.
        ''' </summary>
        Private _report As CloudStreetReport

        ''' <summary>
        ''' Filter values kept only to be forwarded to the data layer in the constructor; the
        ''' nullable IDs, vintage and strength bounds may be Nothing, while each flag is always True
        ''' or False.
        ''' </summary>
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productCategoryID As Integer?
        Private ReadOnly _productSubCategoryID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _isOrganic As Boolean
        Private ReadOnly _isBiodynamic As Boolean
        Private ReadOnly _isFineWine As Boolean
        Private ReadOnly _isSparkling As Boolean
        Private ReadOnly _isVegetarian As Boolean
        Private ReadOnly _isVegan As Boolean
        Private ReadOnly _producerID As Integer?
        Private ReadOnly _searchRegionID As Integer?
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _isAgency As Boolean
        Private ReadOnly _isVindies As Boolean
        Private ReadOnly _isAgencyOrVindies As Boolean
        Private ReadOnly _isNotAgencyAndNotVindies As Boolean
        Private ReadOnly _productTagID As Integer?
        Private ReadOnly _productVarietyID As Integer?
        Private ReadOnly _colourID As Integer?
        Private ReadOnly _vintage As Integer?
        Private ReadOnly _minProductStrength As Decimal?
        Private ReadOnly _maxProductStrength As Decimal?
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _hasStock As Boolean
        ''' <summary>
        ''' Result of the data-layer load. Its Success flag is checked in the constructor, and its
        ''' Data feeds both the report and the grid.
        ''' </summary>
        Private ReadOnly _movement_RetailStockCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New( _
        DBSearchText As String, _
        ProductTypeID As Integer?, _
        ProductCategoryID As Integer?, _
        ProductSubCategoryID As Integer?, _
        ProductID As Integer?, _
        IsOrganic As Boolean, _
        IsBiodynamic As Boolean, _
        IsFineWine As Boolean, _
        IsSparkling As Boolean, _
        IsVegetarian As Boolean, _
        IsVegan As Boolean, _
        ProducerID As Integer?, _
        SearchRegionID As Integer?, _
        SupplierID As Integer?, _
        IsAgency As Boolean, _
        IsVindies As Boolean, _
        IsAgencyOrVindies As Boolean, _
        IsNotAgencyAndNotVindies As Boolean, _
        ProductTagID As Integer?, _
        ProductVarietyID As Integer?, _
        ColourID As Integer?, _
        Vintage As Integer?, _
        MinProductStrength As Decimal?, _
        MaxProductStrength As Decimal?, _
        IsActive As Boolean, _
        HasStock As Boolean)

            ' Fields are assigned before the load below because the Get call reads the fields, not
            ' the parameters.
            _dBSearchText = DBSearchText
            _productTypeID = ProductTypeID
            _productCategoryID = ProductCategoryID
            _productSubCategoryID = ProductSubCategoryID
            _productID = ProductID
            _isOrganic = IsOrganic
            _isBiodynamic = IsBiodynamic
            _isFineWine = IsFineWine
            _isSparkling = IsSparkling
            _isVegetarian = IsVegetarian
            _isVegan = IsVegan
            _producerID = ProducerID
            _searchRegionID = SearchRegionID
            _supplierID = SupplierID
            _isAgency = IsAgency
            _isVindies = IsVindies
            _isAgencyOrVindies = IsAgencyOrVindies
            _isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
            _productTagID = ProductTagID
            _productVarietyID = ProductVarietyID
            _colourID = ColourID
            _vintage = Vintage
            _minProductStrength = MinProductStrength
            _maxProductStrength = MaxProductStrength
            _isActive = IsActive
            _hasStock = HasStock

            ' Load from cache / database
            _movement_RetailStockCacheItem = Helpers.RENNONOR.DataLayer.Movement_RetailStock.Get( _
            _dBSearchText, _
            _colourID, _
            _hasStock, _
            _isActive, _
            _isBiodynamic, _
            _isFineWine, _
            _isOrganic, _
            _isSparkling, _
            _producerID, _
            _productCategoryID, _
            _productID, _
            _productSubCategoryID, _
            _productTagID, _
            _productTypeID, _
            _productVarietyID, _
            _searchRegionID, _
            _supplierID, _
            _vintage, _
            _isVegan, _
            _isVegetarian, _
            _isAgency, _
            _isVindies, _
            _isAgencyOrVindies, _
            _isNotAgencyAndNotVindies, _
            _maxProductStrength, _
            _minProductStrength)

            ' The Get call above passes the filters in its own order, not the constructor's
            ' (colour first, vegan after vintage, max strength before min). Because many arguments
            ' share the Integer? or Boolean type, a swapped argument would still compile, so edits
            ' must follow the Get signature exactly. A failed load throws here with the cache item
            ' attached, so GenerateReport never works on a failed result.
            If Not (_movement_RetailStockCacheItem.Success) Then Throw New Structures.CacheItemException(_movement_RetailStockCacheItem)
        End Sub

        ''' <summary>
        ''' Generate CloudStreetReport
        ''' </summary>
        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

            ' The same cache data is handed to the report here and to the grid in
            ' Movement_RetailStockGrid.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _movement_RetailStockCacheItem.Data)
            ' Adds the single grid section; it must follow the line above because it uses
            ' _report.PageType.
            Movement_RetailStockGrid()
            Return _report

        End Function

        ''' <summary>
        ''' Fixed name that does not change with the filters, so every run of this report produces
        ''' the same document name.
        ''' </summary>
        Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
            Get
                Return "Retail Stock Categorised Report"
            End Get
        End Property
#Region " Report Sections "

        ''' <summary>
        ''' Movement_RetailStockGrid
        ''' </summary>
        Private Sub Movement_RetailStockGrid()

         ' The grid takes its page type from the report so that both share the A4 landscape
         ' setting.
         Dim grid As New GridSection(_report.PageType, _
         _movement_RetailStockCacheItem.Data, _
         AbstractBorderType.Grid, _
         False, 8)

            ' Each call binds one Movement_RetailStock field to a header; vbCrLf in later headers
            ' splits the header text over two lines.
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PRODUCTFULLNAME, ColumnType.Text, , , "Product", , , 200)
            ' Fixed-point with no decimals, so a vintage of 2015 shows as "2015" with no decimal
            ' part.
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.VINTAGE, ColumnType.Number, , AlignmentH.Centre, "Vintage", , , 80, , , "{0:f0}")
            ' The p2 percent format multiplies by 100, so the stored strength must be a fraction:
            ' 0.135 shows as about 13.50 %.
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PRODUCTSTRENGTH, ColumnType.Number, , AlignmentH.Centre, "Strength" & vbCrLf & "(%)", , , 60, , , "{0:p2}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.COLOURNAME, ColumnType.Text, , , "Colour", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PRODUCTTYPENAME, ColumnType.Text, , , "Product" & vbCrLf & "Type", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PRODUCTCATEGORYNAME, ColumnType.Text, , , "Product" & vbCrLf & "Category", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PRODUCTSUBCATEGORYNAME, ColumnType.Text, , , "Product" & vbCrLf & "Sub-Category", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.CONTINENTNAME, ColumnType.Text, , , "Continent", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.COUNTRYNAME, ColumnType.Text, , , "Country", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.PARENTREGIONNAME, ColumnType.Text, , , "Region", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.SUBREGIONNAME, ColumnType.Text, , , "Sub-Region", , , 120)
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.SUBSUBREGIONNAME, ColumnType.Text, , , "Sub-Sub-Region", , , 120)
            ' c2 uses the current culture's currency symbol with two decimals, so 12.5 shows as
            ' 12.50 with that symbol.
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.RETAILPRICEEXCVAT, ColumnType.Number, , AlignmentH.Centre, "Retail Price" & vbCrLf & "Exc VAT", , , 80, , , "{0:c2}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.RETAILPRICE, ColumnType.Number, , AlignmentH.Centre, "Retail Price" & vbCrLf & "Inc VAT", , , 80, , , "{0:c2}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.BONDEDPRICE, ColumnType.Number, , AlignmentH.Centre, "Bonded" & vbCrLf & "Price", , , 80, , , "{0:c2}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.ITEMCOSTPRICE, ColumnType.Number, , AlignmentH.Centre, "Item" & vbCrLf & "Cost", , , 80, , , "{0:c2}")
            ' Also uses p2, so a margin stored as 0.4 shows as about 40.00 %.
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.MARGINPERCENT, CloudStreet.Reporting.Constants.ColumnType.Number, , AlignmentH.Centre, "Margin", , , 80, , , "{0:p2}")
            ' Only this column and the two stock columns after it pass ColumnSummaryType.Sum. The
            ' format adds group separators and up to three decimals, so 1234.5 shows as "1,234.5"
            ' and 12 shows as "12".
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.TOTALBONDEDSTOCKQTY, CloudStreet.Reporting.Constants.ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Centre, "Total Bonded" & vbCrLf & "Stock", , , 90, , , "{0:###,0.###}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.TOTALDUTYPAIDSTOCKQTY, CloudStreet.Reporting.Constants.ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Centre, "Total Duty" & vbCrLf & "Paid Stock", , , 90, , , "{0:###,0.###}")
            grid.AddColumn(DAL.Silos.Movement_RetailStock.Fields.TOTALNETSTOCKQTY, CloudStreet.Reporting.Constants.ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Centre, "Total" & vbCrLf & "Net Stock", , , 90, , , "{0:###,0.###}")
            ' The grid is the only section added to the report.
            _report.AddSection(grid, SpacerType.Medium)

        End Sub

#End Region

    End Class
End Namespace
