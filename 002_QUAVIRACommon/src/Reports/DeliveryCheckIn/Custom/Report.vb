' Builds a printable A4 portrait delivery check-in sheet for one purchase order. The constructor
' loads the purchase order and its check-in line list up front, and throws if either load is
' unsuccessful, so GenerateReport can rely on both tables being present. GenerateReport creates
' the report object. The private section builders then append a header and footer, a details list
' for the order, and a grid of its lines, all through the shared _report field.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.DeliveryCheckIn.Custom
    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Set only by GenerateReport. The section builders dereference it, so they work only after
        ''' that assignment.
        ''' </summary>
        Private _report As CloudStreetReport

#Region "Fields"
        'Report object properties - REQUIRED - MUST be defined by the report developer (use the constructor)
        Private ReadOnly _reportTitle As String

        'Cache items - REQUIRED - to be defined by the report developer
        Private ReadOnly _purchaseOrderCacheItem As CacheItem
        Private ReadOnly _purchaseOrderLine_DeliveryCheckInListCacheItem As CacheItem
        Private ReadOnly _locationCacheItem As CacheItem
        Private ReadOnly _deliveryOrderLineCacheItem As CacheItem
        Private ReadOnly _purchaseOrderCreditLineCacheItem As CacheItem

#End Region

        ''' <summary>
        ''' Throws CacheItemException when either query fails, or when the purchase order result is
        ''' not a single row. The line list may be empty, because only its success is checked.
        ''' </summary>
        Sub New(purchaseOrderID As Integer)

            _purchaseOrderCacheItem = DataLayer.PurchaseOrder.Get(purchaseOrderID)
            If Not _purchaseOrderCacheItem.Success Then Throw New CacheItemException(_purchaseOrderCacheItem)
            If Not _purchaseOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_purchaseOrderCacheItem, True)

            ' Pull the table of Delivery Check In products
            _purchaseOrderLine_DeliveryCheckInListCacheItem = DataLayer.PurchaseOrderLine_DeliveryCheckInList.Get(purchaseOrderID:=purchaseOrderID)
            If Not _purchaseOrderLine_DeliveryCheckInListCacheItem.Success Then Throw New CacheItemException(_purchaseOrderLine_DeliveryCheckInListCacheItem)

            'Report property initialisation - REQUIRED
            _reportTitle = "Delivery Check-In Sheet"
            ' Reading Rows(0) relies on the single-row check above. The file name is the title, a
            ' dash, then the order's number text, giving "Delivery Check-In Sheet - " followed by
            ' that text.
            DocumentFileName = $"Delivery Check-In Sheet - {_purchaseOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)}"
        End Sub

#Region "Build Report"


#Region "IReport Implementation"
        ''' <summary>
        ''' A read-only auto property can only be assigned inside the constructor, which is why
        ''' DocumentFileName is set there.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' A fresh report is built on every call, replacing any earlier one in _report. The
            ' three builders must run after this line, because each one adds to it.
            _report = New CloudStreetReport(PageTypes.A4_Portrait, _purchaseOrderCacheItem.Data)
            HeaderFooterSection()
            PurchaseOrder_DetailsSection()
            PurchaseOrderLineGrid()
            Return _report
        End Function

#End Region

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(GenericHeader(_reportTitle))
            _report.AddFooterSection(CustomCommon.StandardFooter())
        End Sub

        Private Sub PurchaseOrder_DetailsSection()
            ' Bound to the single-row purchase order table. Each AddItem pairs a label with a
            ' column name of that table, and the notes item is allowed to span several lines.
            Dim purchaseOrderDetails As New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, Nothing, IndentMultiplyer:=20, autoResizeDimension:=8)
            With purchaseOrderDetails.NewColumn(width:=120, startX:=0, startY:=30)
                .AddItem("Purchase Order No:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
                .AddItem("Supplier:", DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME)
                .AddItem("Delivery Depot:", DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONNAME)
                .AddItem("Notes:", DAL.Silos.PurchaseOrder.Fields.ADMINNOTE, IsMultiLine:=True)
            End With
            _report.AddSection(purchaseOrderDetails, SpacerType.A_Full_Line_Break)
        End Sub

        Private Sub PurchaseOrderLineGrid()
            ' Bound to the check-in line table, giving one grid row per line returned by the
            ' constructor's query.
            Dim poLineGrid As New GridSection(_report.PageType, _purchaseOrderLine_DeliveryCheckInListCacheItem.Data, autoResizeDimension:=8, totalText:="Total")

            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERLINENOTEXT, heading:="Line No", displayWidth:=60)
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PRODUCTFULLNAME, heading:="Product")
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.ISORGANIC, ColumnType.Boolean, heading:="Organic?", displayWidth:=90, format:="YesNull")
            ' The vbCrLf splits the heading text onto two lines within the column.
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYDEFAULTSTOCKLOCATIONNAME, heading:=$"Delivery{vbCrLf}Location", displayWidth:=100)
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.NOTES, heading:="Notes")
            ' The "{0:n0}" format shows the value with group separators and no decimal places, so
            ' 1234 prints as "1,234".
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.OUTSTANDINGBATCHQTY, heading:=($"Outstanding{vbCrLf}Case Qty"), displayWidth:=75, format:="{0:n0}")
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.BATCHSIZE, heading:=($"Case{vbCrLf}Size"), displayWidth:=45, format:="{0:n0}")
            poLineGrid.AddColumn(DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.OUTSTANDINGQTY, heading:=($"Outstanding{vbCrLf}Item Qty"), displayWidth:=75, format:="{0:n0}")


            _report.AddSection(poLineGrid, SpacerType.A_Full_Line_Break)

        End Sub

#End Region

    End Class
End Namespace
