' Produces a stock-movement listing as a single-grid report on an A4 landscape page. The
' constructor stores every filter and fetches the matching movement rows through the data layer
' straight away. A bad query therefore fails when the report object is built, not when it is
' generated. GenerateReport wraps the fetched rows in a new report, and MovementGrid lays them out
' as one grid section with a fixed set of columns. The report and its grid share the same fetched
' data, which is fetched once per instance however many times the report is generated.
Imports System.Drawing
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Reports.StockHistory.Excel

    ''' <summary>
    ''' Exposes the report contract through DocumentFileName and GenerateReport; all filtering is
    ''' decided at construction.
    ''' </summary>
    Public Class Report
        Implements IReport

#Region "Variables"

        ''' <summary>
        ''' Set by GenerateReport and read by MovementGrid for its page type and as the target of
        ''' the grid section; it stays Nothing until GenerateReport runs.
        ''' </summary>
        Private _report As CloudStreetReport

        ''' <summary>
        ''' These filter values are read only by the constructor's data fetch, and Nothing in a
        ''' nullable filter is passed straight through to the data layer.
        ''' </summary>
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _stockLocationID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _movementTypeID As Integer?
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _stockTypeID As Integer?
        Private ReadOnly _purchaseOrderNo As Integer?
        Private ReadOnly _isOurStock As Boolean
        Private ReadOnly _isCurrent As Boolean
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _addedByUID As Integer?


        ''' <summary>
        ''' Holds the fetched rows and the fetch status; the constructor checks that the fetch
        ''' succeeded before any other member reads its Data.
        ''' </summary>
        Private ReadOnly _movementCacheItem As CacheItem

#End Region

#Region "Properties"

        ''' <summary>
        ''' The name is fixed whatever filters are chosen, so two reports with different filters get
        ''' the same file name.
        ''' </summary>
        Public ReadOnly Property DocumentFileName() As String = "Stock History Report" Implements IReport.DocumentFileName

#End Region

#Region "Constructor"

        Public Sub New(LocationID As Integer?, StockLocationID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, MovementTypeID As Integer?, DateFrom As Date?, DateTo As Date?, StockTypeID As Integer?, PurchaseOrderNo As Integer?, IsOurStock As Boolean, IsCurrent As Boolean, ClientID As Integer?, AddedByUID As Integer?)

            _locationID = LocationID
            _stockLocationID = StockLocationID
            _productTypeID = ProductTypeID
            _productID = ProductID
            _movementTypeID = MovementTypeID
            _dateFrom = DateFrom
            _dateTo = DateTo
            _stockTypeID = StockTypeID
            _purchaseOrderNo = PurchaseOrderNo
            _isOurStock = IsOurStock
            _isCurrent = IsCurrent
            _clientID = ClientID
            _addedByUID = AddedByUID

            ' Arguments go in the order the data layer expects, which differs from the
            ' constructor's parameter order. Most filters are Integer?, so reordering them here
            ' would silently swap filters without a compile error.
            _movementCacheItem = Helpers.RENNONOR.DataLayer.Movement.Get(_dateFrom, _dateTo, _addedByUID, _clientID, _isCurrent, _isOurStock, _locationID, _movementTypeID, _productID, _stockLocationID, _stockTypeID, _purchaseOrderNo, _productTypeID)
            ' A failed fetch raises CacheItemException carrying the cache item, so no instance is
            ' left holding unusable data.
            If Not _movementCacheItem.Success Then Throw New CacheItemException(_movementCacheItem)

        End Sub

#End Region

#Region "Report Methods"

        ''' <summary>
        ''' Each call builds a fresh report from the rows already fetched and replaces the previous
        ''' one in _report; no new query is run.
        ''' </summary>
        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _movementCacheItem.Data)
            ' Must follow the assignment above, because MovementGrid reads _report.PageType and
            ' adds its section to _report.
            MovementGrid()

            Return _report
        End Function

#End Region

#Region "Report Section Methods"

        Private Sub MovementGrid()
            ' The grid takes the same rows and page type as the report, and columns appear left to
            ' right in the order they are added below.
            Dim section = New GridSection(_report.PageType, _movementCacheItem.Data, AbstractBorderType.Full_Strip_Bold, False, 8, False)
            section.AddColumn(Movement.Fields.LOCATIONNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Depot", "", autoSizeWidth:=120)
            section.AddColumn(Movement.Fields.PRODUCTFULLNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Product", "", autoSizeWidth:=300)
            ' This is the only column with a total: the Sum summary adds item quantities across
            ' all rows. The format shows group separators and up to three decimals with trailing
            ' zeros dropped, so 1234.5 shows as 1,234.5 and 12 as 12.
            section.AddColumn(Movement.Fields.ITEMQTY, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Stock" + vbCrLf + "Item Qty", "", autoSizeWidth:=50, formatString:="{0:###,0.###}")
            section.AddColumn(Movement.Fields.PRODUCTNOTEXT, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Product No", "", autoSizeWidth:=60)
            section.AddColumn(Movement.Fields.PRODUCERNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Producer", "", autoSizeWidth:=150)
            section.AddColumn(Movement.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Product Type", "", autoSizeWidth:=150)
            section.AddColumn(Movement.Fields.MOVEMENTTYPENAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Movement" + vbCrLf + "Type", "", autoSizeWidth:=120)
            ' The date sits in a Text column, and its format string gives a two-digit day,
            ' abbreviated month name, four-digit year and 24-hour hours and minutes, centred.
            section.AddColumn(Movement.Fields.MOVEMENTDATETIME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Center, "Stock Movement" + vbCrLf + "Date/Time", "", autoSizeWidth:=140, formatString:="{0:dd MMM yyyy HH:mm}")
            section.AddColumn(Movement.Fields.STOCKTYPENAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Stock Type", "", autoSizeWidth:=120)
            section.AddColumn(Movement.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Client Account", "", autoSizeWidth:=120)
            section.AddColumn(Movement.Fields.STOCKLOCATIONNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Stock Location", "", autoSizeWidth:=120)

            section.AddColumn(Movement.Fields.ROTATIONNO, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Rotation No", "", autoSizeWidth:=100)
            section.AddColumn(Movement.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Purchase" + vbCrLf + "Order No", "", autoSizeWidth:=90)
            section.AddColumn(Movement.Fields.SALESORDERLINENOTEXT, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Sales" + vbCrLf + "Order No", "", autoSizeWidth:=90)
            section.AddColumn(Movement.Fields.CREDITSALESORDERNOTEXT, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Credit Sales" + vbCrLf + "Order No", "", autoSizeWidth:=90)
            section.AddColumn(Movement.Fields.BONDEDPICKLISTREF, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Bonded Pick" + vbCrLf + "List Ref", "", autoSizeWidth:=70)
            section.AddColumn(Movement.Fields.PICKLISTREF, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Pick" + vbCrLf + "List Ref", "", autoSizeWidth:=70)
            section.AddColumn(Movement.Fields.BUYINGCLIENTNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Buying Client", "", autoSizeWidth:=120)

            section.AddColumn(Movement.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Recorded By", "", autoSizeWidth:=100)
            section.AddColumn(Movement.Fields.NOTES, ColumnType.Text, ColumnSummaryType.Nothing, AlignmentH.Left, "Notes", "", autoSizeWidth:=200)

            ' SpacerType.None adds no spacer with the section, and this grid is the report's only
            ' section.
            _report.AddSection(section, SpacerType.None)
        End Sub

#End Region

    End Class

End Namespace
