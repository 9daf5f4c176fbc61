' Produces the GRNI analysis report as one A4 landscape grid of purchase orders. The constructor
' saves the supplier and currency filters and loads the matching rows from the data layer
' immediately. If the load fails it throws a CacheItemException, so a bad query surfaces before
' any rendering starts. GenerateReport creates the CloudStreetReport over the loaded data.
' PurchaseOrder_GRNIAnalysisListGrid then builds the column layout against that report's page type
' and appends it as a section.
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Silos.Constants
Imports QUAVIRA.Common.DAL.Silos

Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Constants

Namespace Reports.GRNIAnalysis.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

        ''Parameters
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _currencyID As Integer?

        ''CacheItems
        Private ReadOnly _purchaseOrder_GRNIAnalysisListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#Region "Constructors"
        Public Sub New(SupplierID As Integer?, CurrencyID As Integer?)

            ''Set download file name
            DocumentFileName = "GRNI Analysis Report"

            ''Set parameters
            _supplierID = SupplierID
            _currencyID = CurrencyID

            'Populate cacheitems
            _purchaseOrder_GRNIAnalysisListCacheItem = DataLayer.PurchaseOrder_GRNIAnalysisList.Get(_currencyID, _supplierID, Nothing)
            ' Get takes the currency first, then the supplier, with a third argument left as
            ' Nothing. A failed load ends construction here.
            If Not _purchaseOrder_GRNIAnalysisListCacheItem.Success Then Throw New Structures.CacheItemException(_purchaseOrder_GRNIAnalysisListCacheItem, False, False)
        End Sub

#End Region

#Region "Generate Functions"

        Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
            ' This must be created before the grid method runs, since that method reads
            ' _report.PageType and adds its section to _report.
            _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(PageTypes.A4_Landscape, _purchaseOrder_GRNIAnalysisListCacheItem.Data)
            PurchaseOrder_GRNIAnalysisListGrid()
            Return _report
        End Function
        Private Sub PurchaseOrder_GRNIAnalysisListGrid()

            Dim purchaseOrder_GRNIAnalysisListGrid As GridSection
            purchaseOrder_GRNIAnalysisListGrid = New GridSection(_report.PageType, _purchaseOrder_GRNIAnalysisListCacheItem.Data, AbstractBorderType.Full_Border, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.PURCHASEORDERNOTEXT, ColumnType.Text, Nothing, AlignmentH.Left, "Order No", , , 60)
            ' The order date is a Text column with a custom .NET pattern: a two-digit day, the
            ' short month name, a four-digit year and 24-hour time.
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.ORDERDATETIME, ColumnType.Text, Nothing, AlignmentH.Center, "Order Date", , , 140, , , "{0:dd MMM yyyy HH:mm}")
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, Nothing, AlignmentH.Left, "Purchase By")
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.SUPPLIERNAME, ColumnType.Text, Nothing, AlignmentH.Left, "Supplier")
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.ORDERSTATUSNAME, ColumnType.Text, Nothing, AlignmentH.Left, "Order Status")
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.TOTALINCCREDITEXCVAT, ColumnType.Decimal, Nothing, AlignmentH.Right, "PO Total" & vbCrLf & "Inc Credit", , , 90, , , "{0:c2}")
            ' GRNI value is the only column with a Sum summary, so it is the only figure totalled.
            ' The PO total column beside it is shown per row but not summed.
            purchaseOrder_GRNIAnalysisListGrid.AddColumn(PurchaseOrder_GRNIAnalysisList.Fields.GRNIVALUE, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "GRNI Value", , , 90, , , "{0:c2}")
            _report.AddSection(purchaseOrder_GRNIAnalysisListGrid, CloudStreet.Reporting.Constants.SpacerType.Full)
        End Sub

#End Region

    End Class
End Namespace
