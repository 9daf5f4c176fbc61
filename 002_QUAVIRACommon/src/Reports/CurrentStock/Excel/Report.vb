' Builds the current stock report as one A4 landscape grid listing stock by depot, stock location
' and product. The constructor stores seventeen filters: a search text, optional IDs and Boolean
' flags. It fetches the matching rows through DataLayer.Movement_CurrentStock and throws if the
' fetch fails. GenerateReport wraps that data in a new CloudStreetReport and calls
' Movement_CurrentStockGrid, which adds a five-column GridSection whose only summed column is the
' stock quantity. The cache item and _report are shared between these steps, and the grid method
' relies on _report being set first.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Reports.Common

Namespace Reports.CurrentStock.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Replaced on every GenerateReport call and Nothing before the first one.
        ''' Movement_CurrentStockGrid reads its PageType.
        ''' </summary>
        Private _report As CloudStreetReport

        ''' <summary>
        ''' The search text is stored and passed through unchanged. Nothing or an empty string
        ''' reaches the data layer as given.
        ''' </summary>
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _stockLocationID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productCategoryID As Integer?
        Private ReadOnly _productSubCategoryID As Integer?
        Private ReadOnly _productTagID As Integer?
        ''' <summary>
        ''' These flags are plain Boolean, so unlike the ID filters they cannot be left unset. An
        ''' unchecked flag always reaches the data layer as False.
        ''' </summary>
        Private ReadOnly _isOrganic As Boolean
        Private ReadOnly _isBiodynamic As Boolean
        Private ReadOnly _isFineWine As Boolean
        Private ReadOnly _isSparkling As Boolean
        Private ReadOnly _isVegetarian As Boolean
        Private ReadOnly _isVegan As Boolean
        Private ReadOnly _productID As Integer?
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _stockTypeID As Integer?
        Private ReadOnly _isStockItem As Boolean
        ''' <summary>
        ''' Filled and checked in the constructor, so both GenerateReport and the grid read Data
        ''' without checking Success again.
        ''' </summary>
        Private ReadOnly _movement_CurrentStockCacheItem As CacheItem

        Public Sub New(DBSearchText As String,
                       LocationID As Integer?,
                       StockLocationID As Integer?,
                       ProductTypeID As Integer?,
                       ProductCategoryID As Integer?,
                       ProductSubCategoryID As Integer?,
                       ProductTagID As Integer?,
                       IsOrganic As Boolean,
                       IsBiodynamic As Boolean,
                       IsFineWine As Boolean,
                       IsSparkling As Boolean,
                       IsVegetarian As Boolean,
                       IsVegan As Boolean,
                       ProductID As Integer?,
                       IsActive As Boolean,
                       StockTypeID As Integer?,
                       IsStockItem As Boolean)
            _dBSearchText = DBSearchText
            _locationID = LocationID
            _stockLocationID = StockLocationID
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
            _isActive = IsActive
            _stockTypeID = StockTypeID
            _isStockItem = IsStockItem

            ' Get takes its arguments in its own order, not the constructor's. Swapping two
            ' Integer? or two Boolean arguments would still compile, so match each value by name
            ' whenever either signature changes.
            _movement_CurrentStockCacheItem = DataLayer.Movement_CurrentStock.Get(_dBSearchText, _isActive, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _isStockItem, _locationID, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _stockLocationID, _stockTypeID, _isVegan, _isVegetarian)
            ' A failed fetch raises CacheItemException carrying the cache item, so no Report
            ' object is produced for that filter set.
            If Not _movement_CurrentStockCacheItem.Success Then
                Throw New CacheItemException(_movement_CurrentStockCacheItem)
            End If
        End Sub

        ''' <summary>
        ''' The file name is fixed and does not change with the filters.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Current Stock Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' Each call starts a fresh report over the already fetched data, so repeated calls neither
        ''' refetch nor add grids to an earlier report.
        ''' </summary>
        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape,
                                            _movement_CurrentStockCacheItem.Data)

            ' Must come after the assignment above, because the grid uses _report.PageType and
            ' adds its section to _report.
            Movement_CurrentStockGrid()

            Return _report
        End Function

        ''' <summary>
        ''' List of all Movement_CurrentStock items within the specified filter parameters.
        ''' </summary>
        Private Sub Movement_CurrentStockGrid()
            ' Takes the same positional options as the combined broking grid, so the two reports
            ' lay out their grids alike. The order of the arguments must match the GridSection
            ' constructor.
            Dim _section = New GridSection(_report.PageType,
                                           _movement_CurrentStockCacheItem.Data,
                                           CloudStreet.Reporting.Constants.AbstractBorderType.UL_DL_UR_IL_IR,
                                           False,
                                           8,
                                           False,
                                           Nothing,
                                           False,
                                           False,
                                           "Total",
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           False,
                                           Nothing,
                                           False)
            ' These first three text columns pass no arguments after the header, unlike the later
            ' columns, so they rely on AddColumn's defaults for the rest.
            _section.AddColumn(Movement_CurrentStock.Fields.LOCATIONNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Depot",
                               "")
            _section.AddColumn(Movement_CurrentStock.Fields.STOCKLOCATIONNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Stock Location",
                               "")
            _section.AddColumn(Movement_CurrentStock.Fields.PRODUCTFULLNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Product",
                               "")
            ' Product numbers are added as text, so they are shown as stored, not reformatted as
            ' numbers.
            _section.AddColumn(Movement_CurrentStock.Fields.PRODUCTNOTEXT,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Product No",
                               "",
                               Nothing,
                               60)
            ' The only summed column. vbCrLf splits the header over two lines, and {0:n0} shows
            ' 2500 as 2,500 with no decimals.
            _section.AddColumn(Movement_CurrentStock.Fields.STOCKQTY,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Sum,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Stock" & vbCrLf & "Item Qty",
                               "",
                               Nothing,
                               60,
                               format:="{0:n0}")
            ' This grid is the report's only section, so the report is complete once it is added.
            _report.AddSection(_section, CloudStreet.Reporting.Constants.SpacerType.Auto)
        End Sub

    End Class
End Namespace
