' Builds an A4 landscape bonded stock broking report as a single grid, filtered by optional
' client, product and location. The constructor fetches the rows at once and throws if the fetch
' fails, so a Report instance only exists with data loaded. GenerateReport wraps that data in a
' new CloudStreetReport. It then calls BrokingBondedStockGrid, which reads the page type from that
' report, so the report must be assigned before the grid is built.
Option Explicit On
Option Strict On

Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.BL.BusinessObjects
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Reports.BrokingBondedStock.Excel
    Public Class Report
        Implements IReport

#Region "Instance fields"

        Private _report As CloudStreetReport

        Private ReadOnly _clientID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _locationID As Integer?
        ''' <summary>
        ''' Result of the fetch made in the constructor. Its Data feeds both the report and the
        ''' grid, and every later GenerateReport call reuses it without fetching again.
        ''' </summary>
        Private ReadOnly _brokingBondedStockCacheItem As CacheItem

#End Region

#Region "Properties"

        Public ReadOnly Property DocumentFileName As String = "Bonded Stock Broking Report" Implements IReport.DocumentFileName

#End Region

#Region "Constructors"

        Public Sub New(ByVal ClientID As Integer?, ByVal ProductID As Integer?, ByVal LocationID As Integer?)
            _clientID = ClientID
            _productID = ProductID
            _locationID = LocationID

            ' Arguments are positional and put location before product, which differs from the
            ' constructor's order. Any change must follow the Get signature: two swapped Integer?
            ' values would still compile and silently change the filter.
            _brokingBondedStockCacheItem = RENNONOR.DataLayer.BrokingBondedStock.Get(Nothing, _clientID, _locationID, _productID)
            ' Failing here means the caller sees the error when constructing the report, before
            ' GenerateReport is reached.
            If Not _brokingBondedStockCacheItem.Success Then
                Throw New CacheItemException(_brokingBondedStockCacheItem, False, False)
            End If
        End Sub

#End Region

#Region "GenerateReport"

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' Each call creates a new report and replaces any earlier one in _report, so sections
            ' from a previous call are not carried over.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, data:=_brokingBondedStockCacheItem.Data)

            BrokingBondedStockGrid()

            Return _report
        End Function

#End Region

#Region "BrokingBondedStock"
        Private Sub BrokingBondedStockGrid()
            ' Only Item Qty, Total Selling Value and Total Broking Client Value set summaryType
            ' Sum below. The other numeric columns, such as Current Stock Available and Case Size,
            ' ask for no summed figure on the Total row.
            Dim gs As New GridSection(_report.PageType, data:=_brokingBondedStockCacheItem.Data, borderType:=AbstractBorderType.AllInside, fontSize:=8, totalLabel:="Total")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.STOCKTYPENAME, headerText:="Stock Type", headertextAllignement:=AlignmentH.Left, width:=60)
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.CLIENTNAME, headerText:="Client", headertextAllignement:=AlignmentH.Left)
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.PRODUCTFULLNAME, headerText:="Product", headertextAllignement:=AlignmentH.Left)
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.LOCATIONNAME, headerText:="Depot", headertextAllignement:=AlignmentH.Left, width:=90)
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.SALESORDERLINENOTEXT, headerText:="Line No", headertextAllignement:=AlignmentH.Left, width:=60)
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.ROTATIONNO, headerText:="Rotation No", headertextAllignement:=AlignmentH.Left, width:=85)
            ' The n0 format rounds to a whole number with group separators in the current culture,
            ' so 1234.6 shows as 1,235.
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.ITEMQTY, headerText:="Item Qty", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=50, summaryType:=ColumnSummaryType.Sum, numberFormat:="{0:n0}")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.CURRENTSTOCKQTY, headerText:="Current Stock" & vbCrLf & "Available", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=60, numberFormat:="{0:n0}")
            ' The c2 format shows currency with two decimals in the current culture, so 12.5
            ' appears as 12.50 with that culture's symbol.
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.ITEMPRICEEXCVAT, headerText:="Selling Price" & vbCrLf & "Exc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=70, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.TOTALSELLINGVALUE, headerText:="Total Selling" & vbCrLf & "Value", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=70, summaryType:=ColumnSummaryType.Sum, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.COMMISSIONEXCVAT, headerText:="Commission" & vbCrLf & "Exc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=75, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.TOTALBROKINGCLIENTVALUE, headerText:="Total Broking" & vbCrLf & "Client Value", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=70, summaryType:=ColumnSummaryType.Sum, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingBondedStock.Fields.BATCHSIZE, headerText:="Case Size", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=50, numberFormat:="{0:n0}")

            ' This grid is the only section added, so it makes up the whole report body.
            _report.AddSection(gs)
        End Sub
#End Region

    End Class
End Namespace
