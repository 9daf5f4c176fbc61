' Produces an Excel-targeted list of sales order lines from the SalesOrderLine_ShortQty query.
' Each line shows its order and dispatch dates, client, account manager, product classification,
' producer, and its order, requested and short-by quantities. The constructor records thirteen
' filters, including separate order-date and dispatch-date ranges, and fetches the matching rows
' at once, throwing CacheItemException if the fetch is not successful. GenerateReport wraps the
' data in an A4 landscape CloudStreetReport and then calls SalesOrderLine_ShortQtyGrid. That
' method must run after _report is assigned because it reads the report's page type.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Builders
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Elements
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Reports.SalesOrderLine_ShortQty.Excel
  Public Class Report
    Implements IReport


    Public ReadOnly Property DocumentFileName As String = "Short Items Report" Implements IReport.DocumentFileName

    Private _report As CloudStreetReport

    Private ReadOnly _filterOrderStatusID As Integer?
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _accountManagerUID As Integer?
    Private ReadOnly _stockTypeID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productCategoryID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _producerID As Integer?
    Private ReadOnly _supplierID As Integer?
    Private ReadOnly _orderDateFrom As Date?
    Private ReadOnly _orderDateTo As Date?
    Private ReadOnly _dispatchDateFrom As Date?
    Private ReadOnly _dispatchDateTo As Date?

    ''' <summary>
    ''' Holds the rows fetched in the constructor; GenerateReport and the grid both read its Data,
    ''' so repeated reports reuse one query result.
    ''' </summary>
    Private ReadOnly _salesOrderLine_ShortQtyCacheItem As CacheItem


    Public Sub New(FilterOrderStatusID As Integer?, ClientID As Integer?, AccountManagerUID As Integer?, StockTypeID As Integer?, ProductTypeID As Integer?, ProductCategoryID As Integer?, ProductID As Integer?, ProducerID As Integer?, SupplierID As Integer?,
                   OrderDateFrom As Date?, OrderDateTo As Date?, DispatchDateFrom As Date?, DispatchDateTo As Date?)

      _filterOrderStatusID = FilterOrderStatusID
      _clientID = ClientID
      _accountManagerUID = AccountManagerUID
      _stockTypeID = StockTypeID
      _productTypeID = ProductTypeID
      _productCategoryID = ProductCategoryID
      _productID = ProductID
      _producerID = ProducerID
      _supplierID = SupplierID
      _orderDateFrom = OrderDateFrom
      _orderDateTo = OrderDateTo
      _dispatchDateFrom = DispatchDateFrom
      _dispatchDateTo = DispatchDateTo

      ' Arguments are positional in the data layer's order, which differs from the constructor's:
      ' the dispatch dates follow the order status, and producer, category, type and supplier come
      ' last. Check any change against the Get signature, since same-typed values would silently
      ' swap.
      _salesOrderLine_ShortQtyCacheItem = Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.Get(_orderDateFrom, _orderDateTo, _accountManagerUID, _clientID, _productID, _stockTypeID, _filterOrderStatusID, _dispatchDateFrom, _dispatchDateTo, _producerID, _productCategoryID, _productTypeID, _supplierID)

      ' A failed fetch stops construction, so GenerateReport never runs against unsuccessful data.
      If (Not _salesOrderLine_ShortQtyCacheItem.Success) Then
        Throw New CacheItemException(_salesOrderLine_ShortQtyCacheItem, False, False)
      End If

    End Sub
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

      ' Must be assigned before the grid is built, since SalesOrderLine_ShortQtyGrid reads
      ' _report.PageType and adds its section to _report.
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _salesOrderLine_ShortQtyCacheItem.Data)

      SalesOrderLine_ShortQtyGrid()

      Return _report

    End Function


    Private Sub SalesOrderLine_ShortQtyGrid()

      Dim gs = New GridSection(_report.PageType, _salesOrderLine_ShortQtyCacheItem.Data, AbstractBorderType.Bottom, False, 8, False, , False, False, "Total")

      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.SalesOrderLineNoText, ColumnType.Text, , , "Line No", , , 75)
      ' Both date columns are typed Text but carry a .NET format string: two-digit day,
      ' abbreviated month name, four-digit year and, here, 24-hour hours and minutes.
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.OrderDateTime, ColumnType.Text, , AlignmentH.Right, "Order Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
      ' Uses the same pattern without the time; vbCrLf puts the header on two lines.
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.CompositeDispatchDate, ColumnType.Text, , AlignmentH.Right, "Actual/Scheduled" & vbCrLf & "Dispatch Date", , , 140, , , "{0:dd MMM yyyy}")
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ClientName, ColumnType.Text, , , "Client", , , 250)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.AccountManagerUserDisplayName, ColumnType.Text, , , "Account" & vbCrLf & "Manager", , , 150)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.StockTypeName, ColumnType.Text, , , "Stock Type", , , 100)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductTypeName, ColumnType.Text, , , "Product Type", , , 200)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductCategoryName, ColumnType.Text, , , "Product Category", , , 200)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductFullName, ColumnType.Text, , , "Product", , , 300)
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProducerName, ColumnType.Text, , , "Producer", , , 200)
      ' The format "{0:###,0.###}" groups thousands, keeps at least one integer digit and up to
      ' three decimals, dropping trailing zeros. So 1234.5 shows as 1,234.5, 0.25 as 0.25 and 12
      ' as 12. The requested and short-by columns use the same format.
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ItemQty, ColumnType.Number, , AlignmentH.Center, "Order Qty", , , 90, , , "{0:###,0.###}")
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.RequestedQty, ColumnType.Number, , AlignmentH.Center, "Requested Qty", , , 90, , , "{0:###,0.###}")
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ShortQty, ColumnType.Number, , AlignmentH.Center, "Short By Qty", , , 90, , , "{0:###,0.###}")
      gs.AddColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.OrderStatusName, ColumnType.Text, , , "Order Status", , , 100)

      ' Without this call the grid is built but never appears in the returned report.
      _report.AddSection(gs)

    End Sub
  End Class
End Namespace
