' Builds an A4 landscape stock report per depot and product, showing prices, cost, margin, stock
' quantity, stock value and days since the last sale. The constructor keeps the filter values (IDs
' that may be Nothing, plus Boolean flags) and loads the matching rows once through the data
' layer, throwing if that load fails. GenerateReport creates the report over those rows and adds
' one bordered grid whose quantity and value columns carry sums. Callers build the object first,
' so any load failure surfaces before generation is attempted.
Imports CloudStreet.Reporting.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Reports.DepotStock.Excel
Public Class Report
  Implements CloudStreet.Reporting.Interfaces.IReport

  Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
  Private ReadOnly _dBSearchText As String
  Private ReadOnly _locationID As Integer?
  Private ReadOnly _productTypeID As Integer?
  Private ReadOnly _productCategoryID As Integer?
  Private ReadOnly _productSubCategoryID As Integer?
  Private ReadOnly _productTagID As Integer?
  Private ReadOnly _isOrganic As Boolean
  Private ReadOnly _isBiodynamic As Boolean
  Private ReadOnly _isFineWine As Boolean
  Private ReadOnly _isSparkling As Boolean
  Private ReadOnly _isVegetarian As Boolean
  Private ReadOnly _isVegan As Boolean
  Private ReadOnly _productID As Integer?
  Private ReadOnly _producerID As Integer?
  Private ReadOnly _regionID As Integer?
  Private ReadOnly _supplierID As Integer?
  Private ReadOnly _isAgency As Boolean
  Private ReadOnly _isVindies As Boolean
  ''' <summary>
  ''' _isAgencyOrVindies and _isNotAgencyAndNotVindies are stored exactly as passed. Nothing here
  ''' derives them from _isAgency and _isVindies, so the caller decides how these flags combine.
  ''' </summary>
  Private ReadOnly _isAgencyOrVindies As Boolean
  Private ReadOnly _isNotAgencyAndNotVindies As Boolean
  Private ReadOnly _productVarietyID As Integer?
  Private ReadOnly _colourID As Integer?
  Private ReadOnly _hasStock As Boolean
  Private ReadOnly _isActive As Boolean
  ''' <summary>
  ''' One loaded result serves both the success check in the constructor and, through its Data, the
  ''' report and grid built later.
  ''' </summary>
  Private ReadOnly _movement_LocationStock_DutyPaidListCacheItem As CacheItem

  Public ReadOnly Property DocumentFileName As String = "Depot Stock Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
  Public Sub New(ByVal DBSearchText As String, ByVal LocationID As Integer?, ByVal ProductTypeID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTagID As Integer?, ByVal IsOrganic As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsSparkling As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVegan As Boolean, ByVal ProductID As Integer?, ByVal ProducerID As Integer?, ByVal RegionID As Integer?, ByVal SupplierID As Integer?, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal ProductVarietyID As Integer?, ByVal ColourID As Integer?, ByVal HasStock As Boolean, ByVal IsActive As Boolean)
    MyBase.New()
    _dBSearchText = DBSearchText
    _locationID = LocationID
    _productTypeID = ProductTypeID
    _productCategoryID = ProductCategoryID
    _productSubCategoryID = ProductSubCategoryID
    _productTagID = ProductTagID
    _isOrganic = IsOrganic
    _isBiodynamic = IsBiodynamic
    _isFineWine = IsFineWine
    _isSparkling = IsSparkling
    _isVegetarian = IsVegetarian
    _isVegan = IsVegan
    _productID = ProductID
    _producerID = ProducerID
    _regionID = RegionID
    _supplierID = SupplierID
    _isAgency = IsAgency
    _isVindies = IsVindies
    _isAgencyOrVindies = IsAgencyOrVindies
    _isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
    _productVarietyID = ProductVarietyID
    _colourID = ColourID
    _hasStock = HasStock
    _isActive = IsActive
    ' The arguments follow Get's own order, not the constructor's, with _producerID last. Most of
    ' them share the types Integer? or Boolean, so a misplaced argument would compile but apply
    ' the wrong filter.
    _movement_LocationStock_DutyPaidListCacheItem = RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.Get(_dBSearchText, _colourID, _hasStock, _isActive, _isAgency, _isAgencyOrVindies, _isBiodynamic, _isFineWine, _isNotAgencyAndNotVindies, _isOrganic, _isSparkling, _isVegan, _isVegetarian, _isVindies, _locationID, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _productVarietyID, _regionID, _supplierID, _producerID)
    ' Failing here keeps GenerateReport from ever running over an unsuccessful load.
    If Not _movement_LocationStock_DutyPaidListCacheItem.Success Then Throw New Structures.CacheItemException(_movement_LocationStock_DutyPaidListCacheItem, False, False)
  End Sub

  Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
    ' A fresh report is created on every call, so calling GenerateReport twice yields two separate
    ' reports rather than one with duplicated grids.
    _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _movement_LocationStock_DutyPaidListCacheItem.Data)
    Movement_LocationStock_DutyPaidListGrid()
    Return _report
  End Function

#Region "Movement_LocationStock_DutyPaidListGrid"
  Private Sub Movement_LocationStock_DutyPaidListGrid()
    ' This depends on _report already being set by GenerateReport, because the grid takes its page
    ' type from it.
    Dim g As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _movement_LocationStock_DutyPaidListCacheItem.Data, AbstractBorderType.OutlineGrid)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.LOCATIONNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Depot", , , 90)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.PRODUCTFULLNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Product", , , 300)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.PRODUCERNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Producer", , , 100)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.PRODUCTNOTEXT, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Product" & vbCrLf & "No", , , 60)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.DEFAULTSTOCKLOCATIONNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Default" & vbCrLf & "Product Location", , , 90)
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.SUPPLIERNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Supplier", , , 150)
    ' "c2" shows two decimals with the current culture's currency symbol, so 12.5 displays as
    ' 12.50 with that symbol.
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.RETAILPRICE, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__RIGHT, "Retail Duty" & vbCrLf & "Paid Price", , , 90, , , "{0:c2}")
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.ITEMCOSTPRICE, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__RIGHT, "Item Cost", , , 90, , , "{0:c2}")
    ' "p1" multiplies by 100 and keeps one decimal, so a stored 0.253 shows as 25.3 %.
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.MARGIN, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__RIGHT, "Retail" & vbCrLf & "Margin", , , 90, , , "{0:p1}")
    ' This column and Total Value are the only summed ones. The format groups thousands and keeps
    ' up to three decimals: 1234.5 shows as 1,234.5, 2 as 2, and 0.1234 as 0.123.
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.STOCKQTY, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__SUM, ALIGNMENTH__RIGHT, "Stock" & vbCrLf & "Item Qty", , , 90, , , "{0:###,0.###}")
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.STOCKVALUE, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__SUM, ALIGNMENTH__RIGHT, "Total" & vbCrLf & "Value", , , 90, , , "{0:c2}")
    ' "n0" rounds to a whole number with grouping, so 45.6 shows as 46 and 1234 as 1,234.
    g.AddColumn(Movement_LocationStock_DutyPaidList.Fields.DAYSSINCELASTSALE, COLUMNTYPE__NUMBER, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__RIGHT, "Days Since" & vbCrLf & "Last Sale", , , 60, , , "{0:n0}")
    _report.AddSection(g, CloudStreet.Reporting.Constants.SpacerType.SingleLine)
  End Sub
#End Region

End Class
End Namespace
