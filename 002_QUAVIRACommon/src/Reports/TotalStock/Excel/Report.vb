' Builds a landscape A4 grid report of stock totals per product from a set of product and stock
' filters. The constructor stores every filter and fetches the matching rows at once through a
' cache item, throwing if the fetch did not succeed, so a constructed instance always holds loaded
' data. GenerateReport then wraps that data in a new report object and calls the private grid
' builder, which reads the report's page type and adds one grid section with ten columns. The grid
' builder depends on _report already being assigned, so it must only be reached through
' GenerateReport.
Namespace Reports.TotalStock.Excel
Public Class Report
    Implements CloudStreet.Reporting.Interfaces.IReport

    ''' <summary>
    ''' Assigned only in GenerateReport and read by Movement_TotalStockListGrid for its page type
    ''' and to add the section; calling the grid builder before it is set would fail on a Nothing
    ''' reference.
    ''' </summary>
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _filterSupplierID As Integer?
    Private ReadOnly _filterSupplierQuoteID As Integer?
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
    Private ReadOnly _isAgency As Boolean
    Private ReadOnly _isVindies As Boolean
    Private ReadOnly _producerID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _vintage As Integer?
    Private ReadOnly _isDutyPaidStockRequired As Boolean
    Private ReadOnly _hasDutyPaidStock As Boolean
    Private ReadOnly _isRecentLowDutyPaidStock As Boolean
    Private ReadOnly _isActive As Boolean
    Private ReadOnly _isStockItem As Boolean

    ''' <summary>
    ''' Filled once in the constructor; its Data is shared by both the report and the grid section,
    ''' so every call to GenerateReport renders the same rows.
    ''' </summary>
    Private ReadOnly _movement_TotalStockListCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Sub New(
           ByVal DBSearchText As String,
           ByVal FilterSupplierID As Integer?,
           ByVal FilterSupplierQuoteID As Integer?,
           ByVal ProductTypeID As Integer?,
           ByVal ProductCategoryID As Integer?,
           ByVal ProductSubCategoryID As Integer?,
           ByVal ProductTagID As Integer?,
           ByVal IsOrganic As Boolean,
           ByVal IsBiodynamic As Boolean,
           ByVal IsFineWine As Boolean,
           ByVal IsSparkling As Boolean,
           ByVal IsVegetarian As Boolean,
           ByVal IsVegan As Boolean,
           ByVal IsAgency As Boolean,
           ByVal IsVindies As Boolean,
           ByVal ProducerID As Integer?,
           ByVal ProductID As Integer?,
           ByVal Vintage As Integer?,
           ByVal IsDutyPaidStockRequired As Boolean,
           ByVal HasDutyPaidStock As Boolean,
           ByVal IsRecentLowDutyPaidStock As Boolean,
           ByVal IsActive As Boolean,
           ByVal IsStockItem As Boolean
           )

        _dBSearchText = DBSearchText
        _filterSupplierID = FilterSupplierID
        _filterSupplierQuoteID = FilterSupplierQuoteID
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
        _isAgency = IsAgency
        _isVindies = IsVindies
        _producerID = ProducerID
        _productID = ProductID
        _vintage = Vintage
        _isDutyPaidStockRequired = IsDutyPaidStockRequired
        _hasDutyPaidStock = HasDutyPaidStock
        _isRecentLowDutyPaidStock = IsRecentLowDutyPaidStock
        _isActive = IsActive
        _isStockItem = IsStockItem
        ' The arguments are positional and listed in a different order from the constructor's
        ' parameters, so any change to either list must keep this call aligned with Get's
        ' parameter order; several parameters share a type, so a swap here would compile silently.
        _movement_TotalStockListCacheItem = Helpers.RENNONOR.DataLayer.Movement_TotalStockList.Get(_dBSearchText, _filterSupplierID, _filterSupplierQuoteID, _hasDutyPaidStock, _isActive, _isBiodynamic, _isDutyPaidStockRequired, _isFineWine, _isOrganic, _isRecentLowDutyPaidStock, _isSparkling, _isStockItem, _isVegan, _isVegetarian, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _vintage, _producerID, _isAgency, _isVindies)
        ' Failure surfaces at construction time, before any report is requested, so callers never
        ' receive a report built over an unsuccessful fetch.
        If Not (_movement_TotalStockListCacheItem.Success) Then Throw New QUAVIRA.Common.Structures.CacheItemException(_movement_TotalStockListCacheItem)
    End Sub
    ''' <summary>
    ''' The file name is fixed and does not reflect the filters applied.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Total Stock Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

        ' Each call creates a fresh report and replaces the previous one held in _report, so
        ' repeated calls do not stack sections onto one document.
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _movement_TotalStockListCacheItem.Data)

        ' Must run after _report is assigned above, since the grid builder reads _report.PageType
        ' and adds its section to it.
        Movement_TotalStockListGrid()
        Return _report
    End Function


    Private Sub Movement_TotalStockListGrid()
        ' The grid uses the same data object as the report and is created with the report's page
        ' type so its layout matches the A4 landscape page.
        Dim MLSec As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _movement_TotalStockListCacheItem.Data, CloudStreet.Reporting.Constants.AbstractBorderType.RoundedThin, False, 8, False, Nothing, False, False, "Total")
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.PRODUCTFULLNAME, CloudStreet.Reporting.Constants.ColumnType.Text, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Product", , , 300)
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.PRODUCERNAME, CloudStreet.Reporting.Constants.ColumnType.Text, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Producer", , , 180)
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.PRODUCTNOTEXT, CloudStreet.Reporting.Constants.ColumnType.Text, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Left, "Product No", , , 60)
        ' Vintage is rendered as a decimal with format f0, so 2015 prints as "2015" with no
        ' grouping separator, unlike n0, which would give "2,015"; it is not summed.
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.VINTAGE, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Vintage", , , 60, , , "{0:f0}")
        ' The four quantity columns are summed into the total row. The format ###,0.### groups
        ' thousands and shows up to three decimals only when present: 1234.5 prints as "1,234.5",
        ' 12.34567 as "12.346" and 0 as "0".
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.CURRENTDUTYPAIDSTOCKQTY, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Current" & vbCrLf & "DP Stock", , , 90, , , "{0:###,0.###}")
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.CURRENTBONDEDSTOCKQTY, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Current" & vbCrLf & "Bonded Stock", , , 90, , , "{0:###,0.###}")
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.LAST30DAYSALESQTY, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Last 30 Days" & vbCrLf & "DP Sales", , , 60, , , "{0:###,0.###}")
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.LAST90DAYSALESQTY, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Last 90 Days" & vbCrLf & "DP Sales", , , 60, , , "{0:###,0.###}")
        ' This day count and the next one use n0, which groups thousands and rounds to whole
        ' numbers, so 1234.6 prints as "1,235". Their summary type is None, so they get no total.
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.SALESDAYS, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Sales Days" & vbCrLf & "In Stock", , , 60, , , "{0:n0}")
        MLSec.AddColumn(QUAVIRA.Common.DAL.Silos.Movement_TotalStockList.Fields.DAYSSINCELASTSALE, CloudStreet.Reporting.Constants.ColumnType.Decimal, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Days Since" & vbCrLf & "Last DP Sale", , , 60, , , "{0:n0}")

        ' Only one section is added, so the whole report consists of this single grid.
        _report.AddSection(MLSec, CloudStreet.Reporting.Constants.SpacerType.FixedOnAllPages)
    End Sub

End Class
End Namespace
