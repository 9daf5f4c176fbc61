' Builds a broking stock grid report from movement data, filtered by optional client, location and
' product IDs. The constructor fetches the data through the data layer straight away and throws if
' the fetch fails. As a result, any Report instance already holds a successful cache item.
' GenerateReport then creates an A4 landscape CloudStreetReport over that data and calls
' Movement_BrokingStockGrid to add one grid section. That grid step must run after the report
' object exists, because it reads its page type and adds itself to it.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Extensions
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.BrokingStock.Excel
  Public Class Report
    Implements IReport

    Private _report As CloudStreetReport
    ''' <summary>
    ''' Each ID may be Nothing; they are passed as they stand to the data layer query, which decides
    ''' what Nothing means for the filter.
    ''' </summary>
    Private ReadOnly _clientID, _locationID, _productID As Integer?

    Private ReadOnly _movement_BrokingStockCacheItem As CacheItem

    Public Sub New(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?)
      _clientID = ClientID
      _locationID = LocationID
      _productID = ProductID

      ' The data is fetched once here rather than in GenerateReport, so repeated GenerateReport
      ' calls render the same data set.
      _movement_BrokingStockCacheItem = DataLayer.Movement_BrokingStock.Get(_clientID, _locationID, _productID)
      ' A failed fetch surfaces as a CacheItemException at construction, before any report object
      ' is built.
      If Not _movement_BrokingStockCacheItem.Success Then
        Throw New CacheItemException(_movement_BrokingStockCacheItem, False, False)
      End If
    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
      ' A new report is created on each call, and the grid built next is attached to this
      ' instance.
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _movement_BrokingStockCacheItem.Data)

      Movement_BrokingStockGrid()

      Return _report
    End Function

    Public ReadOnly Property DocumentFileName As String = "Broking Stock Report" Implements IReport.DocumentFileName

    Private Sub Movement_BrokingStockGrid()
      Dim gs As New GridSection(_report.PageType, _movement_BrokingStockCacheItem.Data,
                                AbstractBorderType.FullGridWithHeaderFooterBorder, False, 8, False, Nothing, False, False,
                                "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

      gs.AddColumn(Movement_BrokingStock.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Client", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Movement_BrokingStock.Fields.LOCATIONNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Depot", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Movement_BrokingStock.Fields.PRODUCTFULLNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Product", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' ColumnSummaryType.Total marks the column for the grid's summary row. "{0:n0}" shows whole
      ' numbers with group separators, so 1234.6 appears as "1,235".
      gs.AddColumn(Movement_BrokingStock.Fields.STOCKQTY, ColumnType.Numeric, ColumnSummaryType.Total, AlignmentH.Right,
                   "Item Qty", "", Nothing, 50, Nothing, Nothing, "{0:n0}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' The unit price has no summary. "{0:c2}" formats it as currency with two decimals in the
      ' current culture, and vbNewLine splits the header over two lines.
      gs.AddColumn(Movement_BrokingStock.Fields.BROKINGSELLINGPRICEEXCVAT, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Right,
                   "Selling Price" & vbNewLine & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Movement_BrokingStock.Fields.TOTALSELLINGVALUE, ColumnType.Numeric, ColumnSummaryType.Total, AlignmentH.Right,
                   "Total Selling" & vbNewLine & "Value", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' Commission is left out of the summary, unlike the value columns on either side of it.
      gs.AddColumn(Movement_BrokingStock.Fields.TOTALCOMMISSIONVALUE, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Right,
                   "Commission" & vbNewLine & "Exc VAT", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Movement_BrokingStock.Fields.TOTALBROKINGCLIENTVALUE, ColumnType.Numeric, ColumnSummaryType.Total, AlignmentH.Right,
                   "Total Broking" & vbNewLine & "Client Value", "", Nothing, 75, Nothing, Nothing, "{0:c2}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

      ' The section is added only after every column is defined, so it goes into the report
      ' complete.
      _report.AddSection(gs, SpacerType.Standard)
    End Sub

  End Class
End Namespace
