' Builds a client stock overview as a single grid on an A4 landscape report, from bonded stock
' sale summary rows. The constructor stores every filter and fetches the data at once, throwing if
' the fetch fails, so a usable instance always holds fetched rows. GenerateReport then creates a
' fresh report over those rows and has BondedStockSaleSummary_ListGrid define the columns and add
' the grid section. The grid method reads _report, so it only works after GenerateReport has
' assigned it.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Reports.ClientStock.Excel
	Public Class Report
		Implements IReport

		''' <summary>
		''' Stays Nothing until GenerateReport runs and is replaced on each call, so
		''' BondedStockSaleSummary_ListGrid must not be called before GenerateReport.
		''' </summary>
		Private _report As CloudStreetReport
		Private ReadOnly _dBSearchText As String
		''' <summary>
		''' The nullable filters are stored as given, Nothing included, and are used only for the
		''' data fetch in the constructor.
		''' </summary>
		Private ReadOnly _locationID, _clientID, _productID, _productTypeID, _productCategoryID, _productSubCategoryID As Integer?
		Private ReadOnly _isOrganic, _isBiodynamic, _isFineWine, _isSparkling, _isVegetarian, _isVegan As Boolean
		Private ReadOnly _producerID, _filterRegionID, _filterVarietyID, _colourID, _salesOrderNo, _purchaseOrderNo As Integer?
		Private ReadOnly _isWWAgency, _isNotWWAgency As Boolean
		Private ReadOnly _isWooCommerce, _isNotWooCommerce As Boolean
		Private ReadOnly _isNonZeroStock As Boolean

		''' <summary>
		''' Filled once in the constructor, so every GenerateReport call renders the same fetched
		''' Data rather than querying again.
		''' </summary>
		Private ReadOnly _bondedStockSaleSummary_ListCacheItem As CacheItem

#Region "IReport Implementation"
		Public ReadOnly Property DocumentFileName As String = "Client Stock Overview Report" Implements IReport.DocumentFileName
#End Region

		Public Sub New(DBSearchText As String,
									 LocationID As Integer?, ClientID As Integer?, ProductID As Integer?, ProductTypeID As Integer?,
									 ProductCategoryID As Integer?, ProductSubCategoryID As Integer?,
									 IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean,
									 ProducerID As Integer?, FilterRegionID As Integer?, FilterVarietyID As Integer?, ColourID As Integer?,
									 SalesOrderNo As Integer?, PurchaseOrderNo As Integer?,
									 IsWWAgency As Boolean, IsNotWWAgency As Boolean, IsWooCommerce As Boolean, IsNotWooCommerce As Boolean,
									 IsNonZeroStock As Boolean)
			_dBSearchText = DBSearchText
			_locationID = LocationID
			_clientID = ClientID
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
			_filterVarietyID = FilterVarietyID
			_colourID = ColourID
			_salesOrderNo = SalesOrderNo
			_purchaseOrderNo = PurchaseOrderNo
			_isWWAgency = IsWWAgency
			_isNotWWAgency = IsNotWWAgency
			_isWooCommerce = IsWooCommerce
			_isNotWooCommerce = IsNotWooCommerce
			_isNonZeroStock = IsNonZeroStock

			' Arguments are passed by position in an order different from the constructor's
			' parameter list, so any added or reordered filter must follow Get's own parameter
			' order, not the field order above.
			_bondedStockSaleSummary_ListCacheItem = Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.Get(_dBSearchText, _clientID, _colourID, _filterRegionID, _filterVarietyID, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _locationID, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTypeID, _purchaseOrderNo, _salesOrderNo, _isNotWWAgency, _isWWAgency, _isVegan, _isVegetarian, _isNotWooCommerce, _isWooCommerce, _isNonZeroStock)

			' Failing here means no Report instance exists with an unsuccessful cache item, which
			' is why GenerateReport reads Data without checking Success.
			If Not _bondedStockSaleSummary_ListCacheItem.Success Then Throw New CacheItemException(_bondedStockSaleSummary_ListCacheItem, False, False)
		End Sub

		Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
			' A new report is built on every call, so calling GenerateReport twice does not stack
			' a second grid onto the first report.
			_report = New CloudStreetReport(PageTypes.A4_Landscape, _bondedStockSaleSummary_ListCacheItem.Data)

			' Must run after the assignment above, because the grid method takes the page type
			' from _report and adds its section to it.
			BondedStockSaleSummary_ListGrid()

			Return _report
		End Function

		Private Sub BondedStockSaleSummary_ListGrid()
			' Only the columns given ColumnSummaryType.Sum, stock items and total stock price,
			' contribute values to the "Total" grand totals row.
			Dim gs = New GridSection(_report.PageType, _bondedStockSaleSummary_ListCacheItem.Data, AbstractBorderType.Inner_Vertical, GrandTotals:="Total")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.PRODUCTFULLNAME, ColumnType.Text, header:="Product", width:=300)
			' The n0 format shows whole numbers with group separators, so 1234 appears as "1,234".
			gs.AddColumn(BondedStockSaleSummary_List.Fields.CURRENTSTOCKQTY, ColumnType.Decimal, ColumnSummaryType.Sum, header:="Stock" & vbNewLine & "Items", alignmentH:=AlignmentH.Right, width:=50, dataFormat:="{0:n0}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.CLIENTNAME, ColumnType.Text, header:="Client", width:=250)
			gs.AddColumn(BondedStockSaleSummary_List.Fields.KEYCONTACTEMAILADDRESS, ColumnType.Text, header:="Email Address", width:=150)
			gs.AddColumn(BondedStockSaleSummary_List.Fields.LOCATIONNAME, ColumnType.Text, header:="Depot", width:=250)
			' This custom format keeps up to three decimals and drops trailing zeros, so 1234.5
			' shows as "1,234.5" and 12 shows as "12".
			gs.AddColumn(BondedStockSaleSummary_List.Fields.PRODUCTVOLUME, ColumnType.Decimal, header:="Volume", alignmentH:=AlignmentH.Right, width:=50, dataFormat:="{0:###,0.###}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.BATCHSIZE, ColumnType.Decimal, header:="Case" & vbNewLine & "Size", alignmentH:=AlignmentH.Right, width:=50, dataFormat:="{0:n0}")
			' c2 formats as currency with two decimals, using the symbol and separators of the
			' current culture.
			gs.AddColumn(BondedStockSaleSummary_List.Fields.ITEMPRICE, ColumnType.Decimal, header:="Item Sale" & vbNewLine & "Price", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:c2}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.CURRENTSTOCKPRICE, ColumnType.Decimal, ColumnSummaryType.Sum, header:="Total Stock" & vbNewLine & "Price", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:c2}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.ROTATIONNO, ColumnType.Text, header:="Rotation No", width:=90)
			' The format gives a two-digit day, an abbreviated month name and a four-digit year.
			gs.AddColumn(BondedStockSaleSummary_List.Fields.ORDERDATETIME, ColumnType.Text, header:="Sale Date", alignmentH:=AlignmentH.Centre, width:=90, dataFormat:="{0:dd MMM yyyy}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.SALESORDERLINENOTEXT, ColumnType.Text, header:="Sales" & vbNewLine & "Order No", width:=60)
			gs.AddColumn(BondedStockSaleSummary_List.Fields.ORIGINALSALEQTY, ColumnType.Decimal, header:="Original Sale" & vbNewLine & "Order Qty", alignmentH:=AlignmentH.Right, width:=60, dataFormat:="{0:n0}")
			' The redemption and client duty quantity columns use the same up-to-three-decimals
			' format as volume, with no summary row.
			gs.AddColumn(BondedStockSaleSummary_List.Fields.BONDEDSALEREDEMPTIONQTY, ColumnType.Decimal, header:="Redemptions" & vbNewLine & "Bonded Stock", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:###,0.###}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.DUTYPAIDSALEREDEMPTIONQTY, ColumnType.Decimal, header:="Redemptions" & vbNewLine & "Duty Paid", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:###,0.###}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.CURRENTSALEDUTYPAIDQTY, ColumnType.Decimal, header:="Client" & vbNewLine & "Duty Paid", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:###,0.###}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.SALEDUTYUNPAIDQTY, ColumnType.Decimal, header:="Client" & vbNewLine & "Duty Unpaid", alignmentH:=AlignmentH.Right, width:=90, dataFormat:="{0:###,0.###}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.PURCHASEORDERDATETIME, ColumnType.Text, header:="Purchase" & vbNewLine & "Date", width:=140, alignmentH:=AlignmentH.Centre, dataFormat:="{0:dd MMM yyyy}")
			gs.AddColumn(BondedStockSaleSummary_List.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, header:="Purchase" & vbNewLine & "Order No", width:=90)
			gs.AddColumn(BondedStockSaleSummary_List.Fields.ORIGINALPURCHASEQTY, ColumnType.Decimal, header:="Original" & vbNewLine & "Order Qty", width:=90, alignmentH:=AlignmentH.Right, dataFormat:="{0:n0}")
			_report.AddSection(gs, CType(4, SpacerType))
		End Sub
	End Class
End Namespace
