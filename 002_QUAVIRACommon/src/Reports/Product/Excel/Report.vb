' Builds an A4 landscape product listing for export. The constructor takes the full set of search
' filters and fetches the matching product rows at once through DataLayer.Product_List.Get. If
' that fetch reports failure, it throws CacheItemException, so a failed query surfaces when the
' report object is created rather than when it is rendered. GenerateReport then wraps the fetched
' data in a CloudStreetReport, and Product_ListGrid lays that data out as a single grid section.
' The cached query result is the only state the two steps share; the filter fields matter only to
' the fetch.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.Product.Excel
Public Class Report
    Implements IReport


    ''' <summary>
    ''' Assigned only in GenerateReport; Product_ListGrid reads its PageType and adds the grid to
    ''' it, so it must be set before the grid is built.
    ''' </summary>
    Private _report As CloudStreetReport
    ''' <summary>
    ''' These filter values are read only by the Get call in the constructor, so changing a filter
    ''' means constructing a new Report.
    ''' </summary>
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _isUserProduct As Boolean
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productCategoryID As Integer?
    Private ReadOnly _productSubCategoryID As Integer?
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
    Private ReadOnly _exciseCodeID As Integer?
    Private ReadOnly _addedDateFrom As Date?
    Private ReadOnly _isPending As Boolean
    Private ReadOnly _isWebAlways As Boolean
    Private ReadOnly _isWebIfStock As Boolean
    Private ReadOnly _isWebBonded As Boolean
    Private ReadOnly _isWebDutyPaid As Boolean
    Private ReadOnly _isActive As Boolean

    ''' <summary>
    ''' Query result fetched once in the constructor and reused by every GenerateReport call; its
    ''' Data feeds both the report and the grid.
    ''' </summary>
    Private ReadOnly _product_ListCacheItem As CacheItem

    Sub New(
        DBSearchText As String,
        IsUserProduct As Boolean,
        ProductTypeID As Integer?,
        ProductCategoryID As Integer?,
        ProductSubCategoryID As Integer?,
        IsOrganic As Boolean,
        IsBiodynamic As Boolean,
        IsFineWine As Boolean,
        IsSparkling As Boolean,
        IsVegetarian As Boolean,
        IsVegan As Boolean,
        ProducerID As Integer?,
        SearchRegionID As Integer?,
        SupplierID As Integer?,
        IsAgency As Boolean,
        IsVindies As Boolean,
        IsAgencyOrVindies As Boolean,
        IsNotAgencyAndNotVindies As Boolean,
        ProductTagID As Integer?,
        ProductVarietyID As Integer?,
        ColourID As Integer?,
        Vintage As Integer?,
        MinProductStrength As Decimal?,
        MaxProductStrength As Decimal?,
        ExciseCodeID As Integer?,
        AddedDateFrom As Date?,
        IsPending As Boolean,
        IsWebAlways As Boolean,
        IsWebIfStock As Boolean,
        IsWebBonded As Boolean,
        IsWebDutyPaid As Boolean,
        IsActive As Boolean
    )

        Me._dBSearchText = DBSearchText
        Me._isUserProduct = IsUserProduct
        Me._productTypeID = ProductTypeID
        Me._productCategoryID = ProductCategoryID
        Me._productSubCategoryID = ProductSubCategoryID
        Me._isOrganic = IsOrganic
        Me._isBiodynamic = IsBiodynamic
        Me._isFineWine = IsFineWine
        Me._isSparkling = IsSparkling
        Me._isVegetarian = IsVegetarian
        Me._isVegan = IsVegan
        Me._producerID = ProducerID
        Me._searchRegionID = SearchRegionID
        Me._supplierID = SupplierID
        Me._isAgency = IsAgency
        Me._isVindies = IsVindies
        Me._isAgencyOrVindies = IsAgencyOrVindies
        Me._isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        Me._productTagID = ProductTagID
        Me._productVarietyID = ProductVarietyID
        Me._colourID = ColourID
        Me._vintage = Vintage
        Me._minProductStrength = MinProductStrength
        Me._maxProductStrength = MaxProductStrength
        Me._exciseCodeID = ExciseCodeID
        Me._addedDateFrom = AddedDateFrom
        Me._isPending = IsPending
        Me._isWebAlways = IsWebAlways
        Me._isWebIfStock = IsWebIfStock
        Me._isWebBonded = IsWebBonded
        Me._isWebDutyPaid = IsWebDutyPaid
        Me._isActive = IsActive
        ' Arguments are positional and follow Get's own order, not the constructor's: for example
        ' _maxProductStrength is passed before _minProductStrength, and many Booleans sit side by
        ' side, so a reordering here would still compile while silently swapping filters.
        Me._product_ListCacheItem = DataLayer.Product_List.Get(Me._addedDateFrom, Me._dBSearchText, Me._colourID, Me._exciseCodeID, Me._isActive, Me._isBiodynamic, Me._isFineWine, Me._isOrganic, Me._isSparkling, Me._producerID, Me._productCategoryID, Me._productSubCategoryID, Me._productTagID, Me._productTypeID, Me._productVarietyID, Me._searchRegionID, Me._supplierID, Me._vintage, Me._isAgency, Me._isPending, Me._isVegan, Me._isVegetarian, Me._isVindies, Me._isWebAlways, Me._isWebIfStock, Me._isAgencyOrVindies, Me._isNotAgencyAndNotVindies, Me._isWebBonded, Me._isWebDutyPaid, Me._isUserProduct, Me._maxProductStrength, Me._minProductStrength)
        ' Construction stops on a failed fetch, so any Report instance that exists holds a
        ' CacheItem whose Success was not False.
        If Me._product_ListCacheItem.Success = False Then Throw New CacheItemException(Me._product_ListCacheItem, False, False)

    End Sub

    ''' <summary>
    ''' Fixed name, whereas the purchase order line report takes its name from the caller.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Products Report" Implements IReport.DocumentFileName

    Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' Each call builds a fresh report from the same cached data, so calling GenerateReport
        ' twice gives two separate reports without querying again.
        Me._report = New CloudStreetReport(PageTypes.A4_Landscape, Me._product_ListCacheItem.Data)
        ' Must come after the assignment above, because the grid builder reads Me._report.PageType
        ' and adds its section to Me._report.
        Me.Product_ListGrid()
        GenerateReport = Me._report
    End Function

    Private Sub Product_ListGrid()
        ' The grid uses the report's page type and the same data; none of the columns below asks
        ' for a summary, so no column is totalled.
        With New GridSection(Me._report.PageType, Me._product_ListCacheItem.Data, AbstractBorderType.OuterBorder, False, 8, False, , False, False, "Total")
            .AddColumn(Product_List.Fields.PRODUCERNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Producer", , , 300)
            ' vbCrLf splits the header onto two lines, here "Product" over "No".
            .AddColumn(Product_List.Fields.PRODUCTNOTEXT, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product" & vbCrLf & "No", , , 60)
            .AddColumn(Product_List.Fields.PRODUCTNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product", , , 300)
            ' f0 prints the year with no decimals and no group separator, e.g. 2015 shows as 2015
            ' rather than 2,015.
            .AddColumn(Product_List.Fields.VINTAGE, ColumnType.Integer32Column, ColumnSummaryType.None, AlignmentH.Center, "Vintage", , , 60, DataDisplayFormat:="{0:f0}")
            ' The p2 format multiplies by 100 and adds a percent sign, e.g. a stored 0.125 shows
            ' as 12.50 %.
            .AddColumn(Product_List.Fields.PRODUCTSTRENGTH, ColumnType.UnitsColumn2Decimal, ColumnSummaryType.None, AlignmentH.Center, "Strength" & vbCrLf & "(%)", , , 60, DataDisplayFormat:="{0:p2}")
            .AddColumn(Product_List.Fields.REGIONNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Region", , , 300)
            .AddColumn(Product_List.Fields.COLOURNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Colour", , , 300)
            .AddColumn(Product_List.Fields.PRODUCTTYPENAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product" & vbCrLf & "Type", , , 300)
            .AddColumn(Product_List.Fields.PRODUCTCATEGORYNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product" & vbCrLf & "Category", , , 120)
            .AddColumn(Product_List.Fields.PRODUCTSUBCATEGORYNAME, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Product" & vbCrLf & "Sub Cat", , , 120)
            .AddColumn(Product_List.Fields.EXCISECODE, ColumnType.StringColumn, ColumnSummaryType.None, AlignmentH.Left, "Excise Code", , , 300)
            ' c2 uses the current culture's currency symbol with two decimals, e.g. 12.5 shows as
            ' £12.50 under a UK culture.
            .AddColumn(Product_List.Fields.RETAILPRICE, ColumnType.DecimalMoneyColumn, ColumnSummaryType.None, AlignmentH.Center, "Retail" & vbCrLf & "Price", , , 90, DataDisplayFormat:="{0:c2}")
            .AddColumn(Product_List.Fields.ITEMCOSTPRICE, ColumnType.DecimalMoneyColumn, ColumnSummaryType.None, AlignmentH.Center, "Avg" & vbCrLf & "Cost Price", , , 90, DataDisplayFormat:="{0:c2}")
            ' SpacerType.None adds the grid without a spacer; this grid is the report's only
            ' section.
            Me._report.AddSection(.Self, SpacerType.None)
        End With
    End Sub

End Class
End Namespace
