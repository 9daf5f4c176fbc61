' Builds an A4 portrait pick list for one sales order. The constructor loads the order's header
' row and its pick-list lines, throws CacheItemException if either load fails or the header is not
' a single row, and takes the title and file name from the order number text. GenerateReport can
' only run after that: it makes a new CloudStreetReport bound to the header data. It then adds the
' header and footer, the order details, one grid per parent product and a signature line, in that
' order.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections

Namespace Reports.SalesOrder_PickList.Custom

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' GenerateReport assigns this. The private section builders all write into it, so they
        ''' must only be called from GenerateReport.
        ''' </summary>
        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _salesOrderCacheItem As CacheItem
        Private ReadOnly _salesOrderLine_PickListCacheItem As CacheItem
        Private ReadOnly _isWWAgencySaleLocation As Boolean

        Public Sub New(salesOrderID As Integer)
            _salesOrderCacheItem = DataLayer.SalesOrder_Report.Get(salesOrderID)
            ' CacheItemException gets False for a failed load and True only for the row-count
            ' check.
            If Not _salesOrderCacheItem.Success Then
                Throw New CacheItemException(_salesOrderCacheItem, False)
            End If
            ' Row 0 is read below, so the header must be exactly one row.
            If Not _salesOrderCacheItem.IsSingleRow Then
                Throw New CacheItemException(_salesOrderCacheItem, True)
            End If

            ' Only success is checked here. An order with no pick-list lines gives no distinct
            ' groups, so the report has no grids.
            _salesOrderLine_PickListCacheItem = DataLayer.SalesOrderLine_PickList.Get(salesOrderID)
            If Not _salesOrderLine_PickListCacheItem.Success Then
                Throw New CacheItemException(_salesOrderLine_PickListCacheItem, False)
            End If

            ' This value feeds both names. An order number text X gives the title "Pick List - X"
            ' and the file name "PickList_X".
            Dim salesOrderNoteText As String = _salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.SALESORDERNOTEXT)
            _isWWAgencySaleLocation = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISWWAGENCYSALELOCATION)

            _reportTitle = $"Pick List - {salesOrderNoteText}"
            DocumentFileName = $"PickList_{salesOrderNoteText}"
        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' A fresh report on each call, so calling again does not carry over sections from an
            ' earlier call.
            _report = New CloudStreetReport(PageTypes.A4_Portrait,
                                            _salesOrderCacheItem.Data)

            Call HeaderFooterSection()
            Call SaleOrderSection()
            Call SalesOrderLine_PickListGrid()
            Call PickedByTextSection()

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            ' The location ID is read as a nullable Integer, so a null location is passed to
            ' LocationHeader rather than failing the conversion.
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _salesOrderCacheItem.Data.Rows(0).Field(Of Integer?)(SalesOrder_Report.Fields.SALELOCATIONID), _isWWAgencySaleLocation))
            _report.AddFooterSection(Common.GenericFooter())
        End Sub

        Private Sub SaleOrderSection()
            ' The list is bound to the header table. Each AddItem names a field of that table, not
            ' a value.
            Dim section = New ListSection(_report.PageType,
                                          _salesOrderCacheItem.Data)
            With section.NewColumn(170)

                .AddItem("Client:", SalesOrder_Report.Fields.CLIENTFULLNAME)
                .AddItem("Deliver To:", SalesOrder_Report.Fields.DELIVERYADDRESSTEXT)
                .AddItem("Client Contact Name:", SalesOrder_Report.Fields.ORDERCONTACTNAME)
                .AddItem("Client Contact Email:", SalesOrder_Report.Fields.ORDERCONTACTEMAIL)
                .AddItem("Client PO Ref:", SalesOrder_Report.Fields.CLIENTPOREF)
                .AddItem("Client Contact Phone No:", SalesOrder_Report.Fields.ORDERCONTACTPHONE, additionalLineSpacers:=True)
                .AddItem("Invoice No:", SalesOrder_Report.Fields.SALESORDERNOTEXT)
                ' The format shows the short weekday, a two-digit day, the short month name and a
                ' four-digit year.
                .AddItem("Order Date:", SalesOrder_Report.Fields.ORDERDATETIME, formatString:="{0:ddd dd MMM yyyy}")
                .AddItem("Scheduled Dispatch:", SalesOrder_Report.Fields.SCHEDULEDDISPATCHDATE, formatString:="{0:ddd dd MMM yyyy}")
                .AddItem("Dispatch From:", SalesOrder_Report.Fields.DISPATCHLOCATIONNAME)
                .AddItem("Delivery Method:", SalesOrder_Report.Fields.DELIVERYMETHODTEXT)
                .AddItem("Client Pick List & Dispatch Notes:", SalesOrder_Report.Fields.PICKLISTANDDISPATCHNOTES, additionalLineSpacers:=True)
                .AddItem("Pick List Notes:", SalesOrder_Report.Fields.PICKLISTMSG, additionalLineSpacers:=True)

            End With
            _report.AddSection(section)
        End Sub

        Private Sub SalesOrderLine_PickListGrid()
            'There most of the time are so few ParentProeuctIDs that a group by will not take in less screen space.
            Dim groupsList As List(Of Integer?) = GeneralHelpers.DistinctValues(Of Integer?)(_salesOrderLine_PickListCacheItem.Data, SalesOrderLine_PickList.Fields.PARENTPRODUCTID)
            ' One grid per distinct PARENTPRODUCTID. Each grid holds only the rows that Filter
            ' returns for that value, so its quantity total covers one parent product.
            For Each group As Integer? In groupsList
                Dim section = New GridSection(_report.PageType, GeneralHelpers.Filter(_salesOrderLine_PickListCacheItem.Data, SalesOrderLine_PickList.Fields.PARENTPRODUCTID, group),
                                              borderStyle:=AbstractBorderType.OuterBorderWithVerticalLines)
                section.AddTitleGroupColumn(SalesOrderLine_PickList.Fields.PARENTPRODUCTFULLNAME)
                section.AddColumn(SalesOrderLine_PickList.Fields.DEFAULTDISPATCHSTOCKLOCATIONNAME, , , , "Location", "", , 80)
                section.AddColumn(SalesOrderLine_PickList.Fields.PRODUCTFULLNAME, , , , "Product")
                ' The quantity is summed per grid and shown with no decimals and with group
                ' separators.
                section.AddColumn(SalesOrderLine_PickList.Fields.ITEMQTY, , ColumnSummaryType.Sum, , "Quantity", "", , 60, , , "{0:n0}")
                ' This column is left blank on purpose, so the picker can tick each line by hand.
                section.AddBlankCheckboxColumn(70, "Checked?")
                section.AddColumn(SalesOrderLine_PickList.Fields.NOTES, title:="Notes")

                _report.AddSection(section)
            Next

        End Sub

        Private Sub PickedByTextSection()
            ' This is added after every grid, so the signature line comes last.
            _report.AddTextSection("Picked By ___________________________")
        End Sub

        ''' <summary>
        ''' It is set only in the constructor.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    End Class

End Namespace
