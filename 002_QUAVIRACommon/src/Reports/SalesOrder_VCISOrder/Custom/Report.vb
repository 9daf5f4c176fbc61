' Builds an A4 portrait VCIS order document for one sales order, with a header and footer, a list
' of delivery details and a grid of order lines. The constructor fetches both the order and its
' lines up front. It throws unless the order fetch succeeds and IsSingleRow holds, then derives
' the file name from the order number. GenerateReport adds the header and footer, the details list
' and the line grid in that sequence. Single values are read from the first order row, which the
' constructor has already checked.
Imports System.Drawing
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Reports.SalesOrder_VCISOrder.Custom
    Public Class Report
        Implements IReport

        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _salesOrderNo As Int32?
        ''' <summary>
        ''' The order item supplies single values for the header, the file name and the details
        ''' list. The lines item supplies the grid rows.
        ''' </summary>
        Private ReadOnly _salesOrderCacheItem, _salesOrderLine_VCISCacheItem As CacheItem
        ''' <summary>
        ''' Has no initialiser; as a read-only auto property it can only be assigned in the
        ''' constructor.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(salesOrderID As Integer)
            'Order Report Data
            _salesOrderCacheItem = RENNONOR.DataLayer.SalesOrder_Report.Get(salesOrderID)
            If (_salesOrderCacheItem.Success = False) Then Throw New QUAVIRA.Common.Structures.CacheItemException(_salesOrderCacheItem)
            ' This check is what makes Rows(0), read below and in HeaderFooterSection, valid. The
            ' extra True argument is the only difference from the failure throw above.
            If (_salesOrderCacheItem.IsSingleRow = False) Then Throw New QUAVIRA.Common.Structures.CacheItemException(_salesOrderCacheItem, True)

            'SalesOrderLine
            _salesOrderLine_VCISCacheItem = RENNONOR.DataLayer.SalesOrderLine_VCISList.Get(salesOrderID)
            ' Only success is checked here; unlike the order fetch, no row-count check is made.
            If (_salesOrderLine_VCISCacheItem.Success = False) Then Throw New QUAVIRA.Common.Structures.CacheItemException(_salesOrderLine_VCISCacheItem)

            'Report Title & File Name
            _salesOrderNo = _salesOrderCacheItem.Data.Rows(0).Field(Of Int32?)(SalesOrder_Report.Fields.SALESORDERNO)
            _reportTitle = "VCIS Order"
            ' An order number of 1045 gives "VCIS Order - 1045". A null number interpolates as
            ' empty, giving "VCIS Order - ".
            DocumentFileName = $"VCIS Order - {_salesOrderNo}"
        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' The order data is the report's root dataset, while the line grid is built on the
            ' lines dataset.
            _report = New CloudStreetReport(PageTypes.A4_Portrait, _salesOrderCacheItem.Data)

            Me.HeaderFooterSection()

            Me.SaleOrderSection()

            Me.SalesOrderLine_PickListGrid()

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            ' The location ID is read from the single order row checked in the constructor.
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _salesOrderCacheItem.Data.Rows(0).Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Report.Fields.SALELOCATIONID)))
            _report.AddFooterSection(GenericFooter())
        End Sub

        Private Sub SaleOrderSection()
            With Me._report
                ' Bound to the order dataset, so each item added below reads its field from the
                ' order row.
                Dim customerOrderList = New ListSection(.PageType, _salesOrderCacheItem.Data, Nothing, 20, lightSection:=False, uniformNamesAndValues:=False, fontSize:=8, borderType:=BorderType.Light, borderTypeHeader:=BorderType.Light)
                Dim customerOrderList_col1 = customerOrderList.NewColumn(140, , 0, 30)
                customerOrderList_col1.AddItem("Customer Purchase Ref:", SalesOrder_Report.Fields.SALESORDERNOTEXT)
                customerOrderList_col1.AddItem("VCIS Delivery Method:", SalesOrder_Report.Fields.DELIVERYMETHODTEXT)
                customerOrderList_col1.AddItem("Delivery Address:", SalesOrder_Report.Fields.DELIVERYADDRESSTEXT)
                customerOrderList_col1.AddItem("Delivery Point Name:", SalesOrder_Report.Fields.DELIVERYCONTACTNAME)
                ' Uses the same field as the line above, so both items show the same value.
                customerOrderList_col1.AddItem("Contact Name:", SalesOrder_Report.Fields.DELIVERYCONTACTNAME)
                customerOrderList_col1.AddItem("Contact Phone No:", SalesOrder_Report.Fields.DELIVERYCONTACTPHONE)
                customerOrderList_col1.AddItem("Delivery Instructions:", SalesOrder_Report.Fields.PERSONALMSG)

                .AddSection(customerOrderList, SpacerType.Large)
            End With
        End Sub

        Private Sub SalesOrderLine_PickListGrid()
            With _report

                Dim gridSection = New GridSection( _
                .PageType, _salesOrderLine_VCISCacheItem.Data, AbstractBorderType.Mini, fontSize:=8, totalsText:="Total" _
                )
                ' A CR LF pair, joined into headers to split them over two lines, for example
                ' "Single" above "Item Qty".
                Dim newLine As String = System.Convert.ToChar(13) & System.Convert.ToChar(10)
                gridSection.AddColumn(SalesOrderLine.Fields.PRODUCTFULLNAME, header:="Product")
                gridSection.AddColumn(SalesOrderLine.Fields.DISPATCHROTATIONNO, header:="Rotation Number", width:=120)
                ' Only the quantity column is summed into the Total row; case prices are shown per
                ' line with no total.
                gridSection.AddColumn(SalesOrderLine.Fields.ITEMQTY, header:="Single" & newLine & "Item Qty", width:=60, totalsType:=ColumnSummaryType.Sum, format:="{0:n0}")
                gridSection.AddColumn(SalesOrderLine.Fields.CASEPRICEEXCVAT, header:="Case Price" & newLine & "Exc VAT", width:=90, format:="{0:c2}")
                .AddSection(gridSection, SpacerType.Large)
            End With

        End Sub

    End Class
End Namespace
