' Builds a landscape A4 bonded stock report as a single grid, filtered by the search text, the
' product and location filters and the Boolean flags passed to the constructor. The constructor
' fetches the filtered purchase summary data straight away and throws if that fetch fails, so a
' Report object always holds usable data. GenerateReport then wraps that data in a new
' CloudStreetReport and adds one grid section whose columns map summary fields to headers and
' display formats.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace Reports.BondedStock.Excel

  Public Class Report
    Implements IReport

#Region "Private Members"

    ''' <summary>
    ''' Set only by GenerateReport and read by BondedStockPurchaseSummaryGrid, so it stays Nothing
    ''' until a report is generated.
    ''' </summary>
    Private _report As CloudStreetReport
    ''' <summary>
    ''' The filter fields below are only read in the constructor's data fetch; a null Integer? or
    ''' False flag is passed to the data layer as given.
    ''' </summary>
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _productID As Integer?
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
    Private ReadOnly _filterRegionID As Integer?
    Private ReadOnly _colourID As Integer?
    Private ReadOnly _supplierID As Integer?
    Private ReadOnly _isAgency As Boolean
    Private ReadOnly _isVindies As Boolean
    Private ReadOnly _isAgencyOrVindies As Boolean
    Private ReadOnly _isNotAgencyAndNotVindies As Boolean
    Private ReadOnly _filterVarietyID As Integer?
    Private ReadOnly _vintage As Integer?
    Private ReadOnly _purchaseOrderNo As Integer?
    Private ReadOnly _isNonZeroStock As Boolean
    ''' <summary>
    ''' Holds the fetched result for the object's lifetime; its Data feeds both the report and the
    ''' grid section.
    ''' </summary>
    Private ReadOnly _bondedStockPurchaseSummaryCacheItem As DAL.Framework.CacheItem

#End Region

    ''' <summary>
    ''' Stores the filters and fetches the data at once, so a failed fetch surfaces when the report
    ''' is created rather than when it is generated.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String, ByVal LocationID As Integer?,
      ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?,
      ByVal ProductCategoryID As Integer?, ByVal ProductSubCategoryID As Integer?,
      ByVal IsOrganic As Boolean, ByVal IsBiodynamic As Boolean,
      ByVal IsFineWine As Boolean, ByVal IsSparkling As Boolean,
      ByVal IsVegetarian As Boolean, ByVal IsVegan As Boolean, ByVal ProducerID As Integer?,
      ByVal FilterRegionID As Integer?, ByVal ColourID As Integer?,
      ByVal SupplierID As Integer?, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean,
      ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean,
      ByVal FilterVarietyID As Integer?, ByVal Vintage As Integer?,
      ByVal PurchaseOrderNo As Integer?, ByVal IsNonZeroStock As Boolean)

      _dBSearchText = DBSearchText
      _locationID = LocationID
      _productID = ProductID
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
      _filterRegionID = FilterRegionID
      _colourID = ColourID
      _supplierID = SupplierID
      _isAgency = IsAgency
      _isVindies = IsVindies
      _isAgencyOrVindies = IsAgencyOrVindies
      _isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
      _filterVarietyID = FilterVarietyID
      _vintage = Vintage
      _purchaseOrderNo = PurchaseOrderNo
      _isNonZeroStock = IsNonZeroStock

      ' The arguments are positional and in a different order from the constructor's parameters.
      ' Many share the type Integer? or Boolean, so swapping two of them still compiles but
      ' applies the wrong filter.
      _bondedStockPurchaseSummaryCacheItem = Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.Get(_dBSearchText,
        _colourID, _filterRegionID, _filterVarietyID, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling,
        _locationID, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTypeID,
        _purchaseOrderNo, _supplierID, _vintage, _isVegan, _isVegetarian, _isAgency, _isVindies, _isAgencyOrVindies,
        _isNotAgencyAndNotVindies, _isNonZeroStock)
      ' Turns an unsuccessful fetch into a CacheItemException carrying the cache item, so callers
      ' never reach GenerateReport with missing data.
      If Not _bondedStockPurchaseSummaryCacheItem.Success Then
        Throw New CacheItemException(_bondedStockPurchaseSummaryCacheItem)
      End If

    End Sub

    ''' <summary>
    ''' Fixed name, the same whatever filters are used.
    ''' </summary>
    Public ReadOnly Property [DocumentFileName] As String = "Bonded Stock Overview Report" Implements IReport.DocumentFileName

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

      ' Builds a fresh report on every call and replaces any earlier one; this must come before
      ' the grid step, which reads _report.PageType.
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _bondedStockPurchaseSummaryCacheItem.Data)

      ' Adds the report's only section.
      BondedStockPurchaseSummaryGrid()

      Return _report

    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Adds one grid column per summary field, then attaches the section to _report. Columns appear
    ''' in the order they are added here.
    ''' </summary>
    Private Sub BondedStockPurchaseSummaryGrid()

      Dim section As GridSection
      ' The named constant documents the otherwise bare Boolean argument in the GridSection call,
      ' so the header is not repeated on later pages.
      Const repeatHeaderOnEachPage As Boolean = False
      ' The grid uses the same data as the report, so every row of the fetched summary becomes a
      ' grid row.
      section = New GridSection(_report.PageType, _bondedStockPurchaseSummaryCacheItem.Data,
                                BorderTypes.None, repeatHeaderOnEachPage, 8, False, Nothing, False, False, "Total")

      ' In headers elsewhere in this method, vbCrLf splits the text over two lines, as in "Stock"
      ' then "Items".
      section.AddColumn(BondedStockPurchaseSummary.Fields.PRODUCTFULLNAME, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Product", , , 300)
      section.AddColumn(BondedStockPurchaseSummary.Fields.PRODUCERNAME, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Producer", , , 100)
      ' This column and Stock Value are the only ones with ColumnSummaryTypes.Sum, so only they
      ' are totalled. "n0" adds group separators and drops decimals, so 1234.6 shows as "1,235".
      section.AddColumn(BondedStockPurchaseSummary.Fields.CURRENTSTOCKQTY, ColumnTypes.Number, ColumnSummaryTypes.Sum,
                        AlignmentH.Right, "Stock" & vbCrLf & "Items", , , 50, , , , "{0:n0}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.PRODUCTTYPENAME, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Product" & vbCrLf & "Type", , , 80)
      ' "f0" is used instead of "n0" so a vintage of 2015 shows as "2015", not "2,015".
      section.AddColumn(BondedStockPurchaseSummary.Fields.VINTAGE, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Vintage", , , 50, , , , "{0:f0}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.LOCATIONNAME, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Depot", , , 100)
      section.AddColumn(BondedStockPurchaseSummary.Fields.SUPPLIERNAME, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Supplier", , , 200)
      ' "###,0.###" keeps at most three decimals and omits a trailing point: 0.75 shows "0.75",
      ' 1234.5 shows "1,234.5", 2 shows "2".
      section.AddColumn(BondedStockPurchaseSummary.Fields.PRODUCTVOLUME, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Volume (l)", , , 50, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.BATCHSIZE, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Case" & vbCrLf & "Size", , , 50, , , , "{0:n0}")
      ' The empty header leaves the currency code column unlabelled; it sits next to Case Cost.
      section.AddColumn(BondedStockPurchaseSummary.Fields.CURRENCYCODE, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "", , , 60)
      ' Case Cost uses a plain number format with no currency symbol. The later "c2" columns take
      ' their symbol from the current culture, for example 12.5 shows as a symbol followed by
      ' "12.50".
      section.AddColumn(BondedStockPurchaseSummary.Fields.BATCHCOSTPRICE, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Case Cost", , , 60, , , , "{0:###,0.00}")
      ' Summed like Stock Items.
      section.AddColumn(BondedStockPurchaseSummary.Fields.CURRENTSTOCKVALUE, ColumnTypes.Number, ColumnSummaryTypes.Sum,
                        AlignmentH.Right, "Stock" & vbCrLf & "Value", , , 90, , , , "{0:c2}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.ITEMSELLINGPRICE, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Item" & vbCrLf & "Price", , , 90, , , , "{0:c2}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.BATCHSELLINGPRICE, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Case" & vbCrLf & "Price", , , 90, , , , "{0:c2}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.ROTATIONNO, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Rotation No", , , 90)
      ' The format gives a two-digit day, abbreviated month name and four-digit year.
      section.AddColumn(BondedStockPurchaseSummary.Fields.ORDERDATETIME, ColumnTypes.String, Nothing,
                        AlignmentH.Center, "Purchase" & vbCrLf & "Date", , , 100, , , , "{0:dd MMM yyyy}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.PURCHASEORDERLINENOTEXT, ColumnTypes.String, Nothing,
                        AlignmentH.Left, "Original" & vbCrLf & "Order No", , , 60)
      section.AddColumn(BondedStockPurchaseSummary.Fields.ORIGINALPURCHASEQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Original" & vbCrLf & "Order Qty", , , 80, , , , "{0:n0}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.PURCHASESTOCKRETURNQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Stock Return", , , 90, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.NETBONDEDSALEQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Bonded Sales", , , 90, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.DUTYPAIDSALEFROMBONDQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Duty Paid From" & vbCrLf & "Bond Sales", , , 90, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.DUTYPAIDREDEMPTIONQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Duty Paid" & vbCrLf & "Redemptions", , , 90, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.CURRENTDUTYPAIDQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Duty Paid" & vbCrLf & "Not Redeemed", , , 90, , , , "{0:###,0.###}")
      section.AddColumn(BondedStockPurchaseSummary.Fields.DUTYUNPAIDQTY, ColumnTypes.Number, Nothing,
                        AlignmentH.Right, "Duty Unpaid" & vbCrLf & "Not Redeemed", , , 90, , , , "{0:###,0.###}")
      ' Adding the section last means every column above is in place before the report owns it.
      _report.AddSection(section)

    End Sub

#End Region

  End Class

End Namespace
