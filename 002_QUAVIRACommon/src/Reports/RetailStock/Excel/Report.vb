' Builds an A4 landscape retail stock list from a filtered stock query. The constructor stores the
' filter values and runs the Movement_RetailStock query at once. It throws a CacheItemException if
' the result is not successful, so data is loaded once per instance, before any report is
' generated. GenerateReport wraps that data in a new CloudStreetReport and calls
' Movement_RetailStockGrid, which adds one grid section with fixed columns to that report. The
' grid method reads _report, so it must run after GenerateReport has assigned it.
Imports CloudStreet
Namespace Reports.RetailStock.Excel
	''' <summary>
	''' Implements IReport through DocumentFileName and GenerateReport. The filters are fixed at
	''' construction because every filter field is ReadOnly and the data is fetched only once.
	''' </summary>
	Public Class Report
		Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Instance Variables"

		''' <summary>
		''' Assigned a fresh report on each GenerateReport call and Nothing until then, so calling
		''' Movement_RetailStockGrid first would throw a NullReferenceException on _report.PageType.
		''' </summary>
		Dim _report As Reporting.Rendering.CloudStreetReport

		''' <summary>
		''' These filter values are read only once, in the constructor's call to
		''' Movement_RetailStock.Get. Nullable ones carry Nothing when no filter is given. No checks
		''' are made here on values or combinations, so a minimum strength above the maximum is
		''' passed through as it is.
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
		''' <summary>
		''' Stored separately from _isAgency and _isVindies, and nothing here derives one flag from
		''' the others, so callers must supply all four.
		''' </summary>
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
		''' Holds the query result: Success gates construction, and Data feeds both the report and
		''' the grid section.
		''' </summary>
		Private ReadOnly _movement_RetailStockCacheItem As DAL.Framework.CacheItem

#End Region

#Region "Report File Name"

		''' <summary>
		''' A fixed name with no extension, the same for every filter set.
		''' </summary>
		Public ReadOnly Property DocumentFileName As String = "Retail Stock List Report" Implements Reporting.Interfaces.IReport.DocumentFileName

#End Region

		Public Sub New(ByVal DBSearchText As String,
					   ByVal ProductTypeID As Integer?,
		   ByVal ProductCategoryID As Integer?,
		   ByVal ProductSubCategoryID As Integer?,
		   ByVal ProductID As Integer?,
		   ByVal IsOrganic As Boolean,
		   ByVal IsBiodynamic As Boolean,
		   ByVal IsFineWine As Boolean,
		   ByVal IsSparkling As Boolean,
		   ByVal IsVegetarian As Boolean,
		   ByVal IsVegan As Boolean,
		   ByVal ProducerID As Integer?,
		   ByVal SearchRegionID As Integer?,
		   ByVal SupplierID As Integer?,
		   ByVal IsAgency As Boolean,
		   ByVal IsVindies As Boolean,
		   ByVal IsAgencyOrVindies As Boolean,
		   ByVal IsNotAgencyAndNotVindies As Boolean,
		   ByVal ProductTagID As Integer?,
		   ByVal ProductVarietyID As Integer?,
		   ByVal ColourID As Integer?,
		   ByVal Vintage As Integer?,
		   ByVal MinProductStrength As Decimal?,
		   ByVal MaxProductStrength As Decimal?,
		   ByVal IsActive As Boolean,
			   ByVal HasStock As Boolean)

			' Each argument is copied to its field unchanged before the query runs, so the query
			' sees exactly what the caller passed.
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

			' Arguments are passed by position in the order Get expects, which differs from the
			' constructor's order. Colour comes first, and max strength comes before min strength,
			' so any new or reordered filter must be matched to Get's signature, not to this
			' constructor.
			_movement_RetailStockCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.Get(_dBSearchText, _colourID, _hasStock, _isActive, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _productVarietyID, _searchRegionID, _supplierID, _vintage, _isVegan, _isVegetarian, _isAgency, _isVindies, _isAgencyOrVindies, _isNotAgencyAndNotVindies, _maxProductStrength, _minProductStrength)

			' Throwing here means no Report object is ever returned with unsuccessful data, so
			' GenerateReport uses Data without checking Success.
			If Not _movement_RetailStockCacheItem.Success Then Throw New Structures.CacheItemException(_movement_RetailStockCacheItem, False, False)
		End Sub

		''' <summary>
		''' Builds a new report on each call and replaces any earlier one in _report. The already
		''' fetched data is reused, so repeated calls do not query again.
		''' </summary>
		Public Function GenerateReport() As Reporting.Rendering.CloudStreetReport Implements Reporting.Interfaces.IReport.GenerateReport

			' The page type set here is read back by the grid section through _report.PageType, so
			' the grid is built for the same page type.
			_report = New Reporting.Rendering.CloudStreetReport(Reporting.Constants.PageTypes.A4_Landscape, _movement_RetailStockCacheItem.Data)

			' Must follow the assignment above, because the grid method reads _report.
			Movement_RetailStockGrid()

			Return _report

		End Function

		''' <summary>
		''' Columns appear left to right in AddColumn order, and every column uses
		''' ColumnSummaryType.None. The widths add up to 1570: 200 for Product, 60 each for Vintage
		''' and Strength, 80 for each of the ten price, cost, margin and remaining stock columns,
		''' and 90 for the stock location and the four duty paid and bonded columns.
		''' </summary>
		Private Sub Movement_RetailStockGrid()

			' Takes the page type from _report and the same Data object the report was built with.
			Dim gridSection = New Reporting.Sections.GridSection(_report.PageType, _movement_RetailStockCacheItem.Data, Reporting.Constants.AbstractBorderType.Top_Bottom, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ProductFullName, Reporting.Constants.ColumnType.Text, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Left, "Product", "", Nothing, 200, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.Vintage, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Vintage", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The p2 format multiplies by 100 and adds a percent sign, so the field is expected as
			' a fraction: 0.135 shows as 13.50 with the percent sign placed by the current
			' culture.
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ProductStrength, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Strength" & vbCrLf & "(%)", "", Nothing, 60, Nothing, Nothing, "{0:p2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The c2 format shows currency with two decimals using the current culture's symbol,
			' so the symbol shown depends on the culture the report is rendered under.
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RetailPriceExcVAT, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Retail Price" & vbCrLf & "Exc VAT", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RetailPrice, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Retail Price" & vbCrLf & "Inc VAT", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.BondedPrice, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Bonded" & vbCrLf & "Price", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ItemCostPrice, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Item Cost", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' Margin also uses p2, so a stored 0.25 appears as 25.00 percent.
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MarginPercent, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Margin", "", Nothing, 80, Nothing, Nothing, "{0:p2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.UnitStockLocationName, Reporting.Constants.ColumnType.Text, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Left, "Unit" & vbCrLf & "Stock Loc", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The n0 format rounds to whole numbers with group separators, so 1234.6 shows as
			' 1,235.
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.UnitNetStockQty, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Unit" & vbCrLf & "Net Stock", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.BOANetStockQty, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "B of A" & vbCrLf & "Net Stock", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.EDINNetStockQty, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Edinburgh" & vbCrLf & "Net Stock", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.INVNetStockQty, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Inverness" & vbCrLf & "Net Stock", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' These four duty paid and bonded columns use ###,0.### instead of n0. They keep up to
			' three decimals and drop trailing zeros, so 1234.5 shows as 1,234.5 and 2 shows as 2,
			' where n0 would show 1,235 and 2.
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TILBURYDUTYPAIDNETSTOCKQTY, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "DP Tilbury" & vbCrLf & "Net Stock", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.OTHERDUTYPAIDNETSTOCKQTY, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Other DP" & vbCrLf & "Net Stock", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TILBURYBONDEDNETSTOCKQTY, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Bond Tilbury" & vbCrLf & "Net Stock", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.OTHERBONDEDNETSTOCKQTY, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Other Bonded" & vbCrLf & "Net Stock", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TotalNetStockQty, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.None, Reporting.Constants.AlignmentH.Right, "Total" & vbCrLf & "Net Stock", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' Adds the grid, the one section this class adds, followed by a small spacer.
			_report.AddSection(gridSection, Reporting.Constants.SpacerType.Small)

		End Sub

	End Class
End Namespace
