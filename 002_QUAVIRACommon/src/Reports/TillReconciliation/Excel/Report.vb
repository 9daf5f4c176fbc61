' Produces an A4 landscape till reconciliation report. For each record it lists the depot, who
' added and confirmed it and when, and the sales, receipts, banked, card balance and written-off
' amounts. The constructor stores the location and reconciliation date-range filters and fetches
' the rows immediately, throwing if the fetch fails. GenerateReport wraps that data in a new
' report and then calls TillReconciliation_ListGrid. The grid call must come second because it
' reads the report's page type and adds its thirteen-column grid to that report.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Silos

Namespace Reports.TillReconciliation.Excel
Public Class Report
    Implements CloudStreet.Reporting.Interfaces.IReport

#Region " Class Vars "

    ''' <summary>
    ''' Assigned in GenerateReport, and TillReconciliation_ListGrid depends on it already being set.
    ''' </summary>
    Private _report As CloudStreetReport
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _reconciliationDateFrom As DateTime?
    Private ReadOnly _reconciliationDateTo As DateTime?

#End Region

#Region " Class Properties "

    Public ReadOnly Property DocumentFileName As String = "Till Reconciliation Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' Loaded once per instance, so every GenerateReport call renders from this same result.
    ''' </summary>
    Private ReadOnly _tillReconciliation_ListCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

#End Region

#Region " Constructor "

    Public Sub New(LocationID As Integer?,
                   ReconciliationDateFrom As DateTime?,
                   ReconciliationDateTo As DateTime?)

        _locationID = LocationID
        _reconciliationDateFrom = ReconciliationDateFrom
        _reconciliationDateTo = ReconciliationDateTo

        ' Any of the three filters may be Nothing, and the data layer decides how a missing filter
        ' narrows the rows.
        _tillReconciliation_ListCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation_List.Get(_reconciliationDateFrom, _reconciliationDateTo, _locationID)
        ' Throwing stops construction, so a Report exists only when the fetch succeeded.
        If Not _tillReconciliation_ListCacheItem.Success Then Throw New Structures.CacheItemException(_tillReconciliation_ListCacheItem)

    End Sub

#End Region

#Region " GenerateReport "

    ''' <summary>
    ''' Can be called more than once, and each call builds a fresh report from the data already
    ''' loaded.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

        _report = New CloudStreetReport(PageTypes.A4_Landscape, _tillReconciliation_ListCacheItem.Data)

        Me.TillReconciliation_ListGrid()

        Return _report

    End Function

#End Region

#Region " TillReconciliation_ListGrid "

    ''' <summary>
    ''' Adds thirteen columns in a fixed order. The depot and initials columns are text. The two
    ''' date/time columns use a dd MMM yyyy HH:mm pattern on a 24-hour clock. The eight money
    ''' columns use the c2 format, so 1234.5 shows as 1,234.50 with the current culture's currency
    ''' symbol under comma grouping. Headers containing vbCrLf split over two lines.
    ''' </summary>
    Private Sub TillReconciliation_ListGrid()

        ' The grid is bound to the same data set passed to the report and takes its page type from
        ' _report, which is why GenerateReport must create the report before calling this method.
        Dim reconGrid As New GridSection(_report.PageType, _tillReconciliation_ListCacheItem.Data,
                                         AbstractBorderType.None, False, 8, False, , False, False, "Total")

        ' Location Name
        reconGrid.AddColumn(TillReconciliation_List.Fields.LOCATIONNAME, ColumnType.Text, , AlignmentH.Left, "Depot",
                            , , 120)

        ' Added Date/Time
        reconGrid.AddColumn(TillReconciliation_List.Fields.ADDEDDATETIME, ColumnType.Text, , AlignmentH.Center,
                            "Added" & vbCrLf & "Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")

        ' Added By
        reconGrid.AddColumn(TillReconciliation_List.Fields.ADDEDBYINITIALS, ColumnType.Text, , AlignmentH.Left,
                            "Added" & vbCrLf & "By", , , 50)

        ' Confirmed Date/Time
        reconGrid.AddColumn(TillReconciliation_List.Fields.CONFIRMEDDATETIME, ColumnType.Text, , AlignmentH.Center,
                            "Confirmed" & vbCrLf & "Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")

        ' Confirmed By
        reconGrid.AddColumn(TillReconciliation_List.Fields.CONFIRMEDBYINITIALS, ColumnType.Text, , AlignmentH.Left,
                            "Conf" & vbCrLf & "By", , , 50)

        ' Total Sales
        reconGrid.AddColumn(TillReconciliation_List.Fields.TOTALSALES, ColumnType.Number, , AlignmentH.Right,
                            "Total" & vbCrLf & "Sales", , , 80, , , "{0:c2}")

        ' Total Receipts
        reconGrid.AddColumn(TillReconciliation_List.Fields.TOTALRECEIPTS, ColumnType.Number, , AlignmentH.Right,
                            "Total" & vbCrLf & "Receipts", , , 80, , , "{0:c2}")

        ' Cash Banked
        reconGrid.AddColumn(TillReconciliation_List.Fields.CASHBANKED, ColumnType.Number, , AlignmentH.Right,
                            "Cash" & vbCrLf & "Banked", , , 70, , , "{0:c2}")

        ' Cheques Banked
        reconGrid.AddColumn(TillReconciliation_List.Fields.CHEQUESBANKED, ColumnType.Number, , AlignmentH.Right,
                            "Cheques Banked", , , 70, , , "{0:c2}")

        ' Card Actual Balance
        reconGrid.AddColumn(TillReconciliation_List.Fields.CARDSACTUALBALANCE, ColumnType.Number, , AlignmentH.Right,
                            "Card" & vbCrLf & "Actual Balance", , , 90, , , "{0:c2}")

        ' Cash Write Off
        reconGrid.AddColumn(TillReconciliation_List.Fields.CASHWRITEOFF, ColumnType.Number, , AlignmentH.Right,
                            "Cash" & vbCrLf & "Write Off", , , 70, , , "{0:c2}")

        ' Cheques Write Off
        reconGrid.AddColumn(TillReconciliation_List.Fields.CHEQUESWRITEOFF, ColumnType.Number, , AlignmentH.Right,
                            "Cheques" & vbCrLf & "Write Off", , , 70, , , "{0:c2}")

        ' Cards Write Off
        reconGrid.AddColumn(TillReconciliation_List.Fields.CARDSWRITEOFF, ColumnType.Number, , AlignmentH.Right,
                            "Cards" & vbCrLf & "Write Off", , , 70, , , "{0:c2}")

        ' This grid is the only section added to the report, so the output consists of this single
        ' table.
        _report.AddSection(reconGrid, SpacerType.NewRow)

    End Sub

#End Region

End Class
End Namespace
