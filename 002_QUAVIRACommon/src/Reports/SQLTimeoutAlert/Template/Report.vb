' Builds a one-page A4 portrait "SQL Timeout Alert" report from the error log's SQL timeout list.
' The constructor loads two cache items and throws as soon as either load fails. It also stores
' the alert texts and the colour the report will use. GenerateReport then creates the report over
' the timeout list data and adds sections in a fixed order: header and footer, two text sections,
' a bar chart of timeouts per timeslot, and a grid grouped by timeslot. Every section method
' writes into the shared _report field, so those methods can only run after GenerateReport has
' created it.
Imports System.Drawing
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Reports.SQLTimeoutAlert.Helpers.Factory
Imports QUAVIRA.Common.Structures
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.Reports.Printouts.Common
Imports QUAVIRA.Common.Helpers

Namespace Reports.SQLTimeoutAlert.Template
Public Class Report
    Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Variables"
    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it, and each private section method dereferences
    ''' it.
    ''' </summary>
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
    Private ReadOnly _reportTitle As String

    Public ReadOnly Property DocumentFileName As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
    Private ReadOnly _timeOutAlertText As String
    Private ReadOnly _azureLevelText As String
    Private ReadOnly _azureLevelTextColour As Color

    ''' <summary>
    ''' Its Data table is the report's data source and also the input for both the chart and the
    ''' grid.
    ''' </summary>
    Private ReadOnly _errorLog_SQLTimeoutListCacheItem As CacheItem
    Private ReadOnly _config_SMSAlertRecipientListCacheItem As CacheItem
#End Region

    ''' <summary>
    ''' Both cache items are loaded before any text is stored, so an instance only exists when both
    ''' loads reported Success; otherwise a CacheItemException carrying the failed item is thrown.
    ''' </summary>
    Sub New(ByVal timeOutAlertText As String, ByVal azureLevelText As String, ByVal azureLevelTextColour As Color)

        _errorLog_SQLTimeoutListCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.Get
        If Not _errorLog_SQLTimeoutListCacheItem.Success Then
            Throw New CacheItemException(_errorLog_SQLTimeoutListCacheItem, False, False)
        End If

        _config_SMSAlertRecipientListCacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Config_SMSAlertRecipientList.Get
        If Not _config_SMSAlertRecipientListCacheItem.Success Then
            Throw New CacheItemException(_config_SMSAlertRecipientListCacheItem, False, False)
        End If

        _reportTitle = "SQL Timeout Alert"

        ' The output file name is the report title.
        Me.DocumentFileName = Me._reportTitle

        Me._timeOutAlertText = timeOutAlertText
        Me._azureLevelText = azureLevelText
        Me._azureLevelTextColour = azureLevelTextColour
    End Sub

#Region "Generate Report"
    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
        ' A new report object is created on every call, so calling GenerateReport twice yields two
        ' separate reports rather than duplicated sections in one.
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Portrait, _errorLog_SQLTimeoutListCacheItem.Data)
        ' The call order here is the order the sections appear in the document.
        HeaderFooterSection()
        SummaryTextSection()
        AzureLevelTextSection()
        SQLTimeoutSummaryGrid()
        SQLTimeoutGrid()

        Return _report
    End Function
#End Region

    Private Sub HeaderFooterSection()
        _report.AddHeaderSection(Common.GenericHeader(_reportTitle, 13, Nothing, 10, Nothing, 9, 200, Nothing, 9, False))
        _report.AddFooterSection(Common.GenericFooter(Nothing))
    End Sub

    Private Sub SummaryTextSection()
        _report.AddTextSection(_timeOutAlertText, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, CloudStreet.Reporting.Constants.AbstractBorderType.None, True, False, 14, Nothing, Nothing, False, False, False, 0, Nothing, CloudStreet.Reporting.Constants.SpacerType.Standard)
    End Sub

    Private Sub AzureLevelTextSection()
        _report.AddTextSection(_azureLevelText, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, CloudStreet.Reporting.Constants.AbstractBorderType.None, True, False, 14, _azureLevelTextColour, Nothing, False, False, False, 0, Nothing, CloudStreet.Reporting.Constants.SpacerType.Standard)
    End Sub

    Private Sub SQLTimeoutSummaryGrid()
        Dim sqltimeoutsummary_dt As New DataTable
        sqltimeoutsummary_dt.Columns.Add("TIMESLOT", GetType(Date))
        sqltimeoutsummary_dt.Columns.Add("TIMESLOTTEXT", GetType(String))
        sqltimeoutsummary_dt.Columns.Add("TIMEOUTCOUNT", GetType(Integer))

        ' One summary row is built per distinct FROMDATETIME. For example, source rows at 10:00,
        ' 10:00 and 10:15 with counts 2, 3 and 1 give two rows: 10:00 with 5 and 10:15 with 1.
        For Each dtm As Date? In GeneralHelpers.DistinctValues(Of Date?)(_errorLog_SQLTimeoutListCacheItem.Data, ErrorLog_SQLTimeoutList.Fields.FROMDATETIME)
            Dim timeout_dt As DataTable = GeneralHelpers.Filter(_errorLog_SQLTimeoutListCacheItem.Data, ErrorLog_SQLTimeoutList.Fields.FROMDATETIME, dtm)
            Dim sqltimeoutsummary_dr As DataRow = sqltimeoutsummary_dt.NewRow
            ' Row 0 of the filtered table always matches dtm, because the filter used that value,
            ' so it serves as the slot's time.
            sqltimeoutsummary_dr.SetField("TIMESLOT", timeout_dt.Rows(0).Field(Of Date?)(ErrorLog_SQLTimeoutList.Fields.FROMDATETIME))
            ' Only hours and minutes are kept for the chart label, so slots from different days
            ' would share the same label text.
            sqltimeoutsummary_dr.SetField("TIMESLOTTEXT", String.Format("{0:HH:mm}", timeout_dt.Rows(0).Field(Of Date?)(ErrorLog_SQLTimeoutList.Fields.FROMDATETIME)))
            ' The slot's total is the sum of TIMEOUTCOUNT over all of its source rows.
            sqltimeoutsummary_dr.SetField("TIMEOUTCOUNT", GeneralHelpers.Sum(Of Integer?)(timeout_dt, ErrorLog_SQLTimeoutList.Fields.TIMEOUTCOUNT))
            sqltimeoutsummary_dt.Rows.Add(sqltimeoutsummary_dr)
        Next

        ' A single bar series plots TIMEOUTCOUNT against the TIMESLOTTEXT labels, with the
        ' category labels drawn at 45 degrees to fit many slots.
        Dim chart_ls As New LinearChartSection(_report.PageType, 700, 300, sqltimeoutsummary_dt, New DataSeries() {New DataSeries(CloudStreet.Reporting.Constants.SeriesType.Bar, "TIMEOUTCOUNT", "TIMESLOTTEXT", Nothing)}, New CloudStreet.Reporting.Models.NumericalAxisDef With {.Label = "No of Timeouts", .LabelPlacement = CloudStreet.Reporting.Constants.GraphAxisLabelPlacement.Far}, New CloudStreet.Reporting.Models.CategoricalAxisDef With {.Label = "Timeslot", .Value = "TIMESLOTTEXT", .LabelPlacement = CloudStreet.Reporting.Constants.GraphAxisLabelPlacement.Far, .LabelAngle = 45}, "TIMESLOT", CloudStreet.Reporting.Constants.GraphSeriesArrangeMode.Cluster, Nothing, Nothing, False, False, CloudStreet.Reporting.Constants.GraphItemPosition.Bottom, Nothing, CloudStreet.Reporting.Constants.GraphItemPosition.None)
        _report.AddSection(chart_ls, CloudStreet.Reporting.Constants.SpacerType.Standard)
    End Sub

    Private Sub SQLTimeoutGrid()
        ' Keeps only rows with a positive count; a null TIMEOUTCOUNT makes the comparison Nothing,
        ' which the Where clause treats as false, so such rows are dropped too.
        Dim timeout_rows = From row As DataRow In _errorLog_SQLTimeoutListCacheItem.Data Where row.Field(Of Integer?)(ErrorLog_SQLTimeoutList.Fields.TIMEOUTCOUNT) > 0

        ' CopyToDataTable throws on an empty sequence, so when there are no timeouts the report
        ' simply ends without a grid.
        If timeout_rows.Count = 0 Then
            Return
        End If

        Dim timeoutgrid_gs As New GridSection(_report.PageType, timeout_rows.CopyToDataTable, CloudStreet.Reporting.Constants.AbstractBorderType.Grid, False, 10, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        ' Rows are grouped under their FROMDATETIME timeslot, shown as HH:mm in the group heading.
        timeoutgrid_gs.AddGroupColumn(ErrorLog_SQLTimeoutList.Fields.FROMDATETIME, CloudStreet.Reporting.Constants.ColumnType.DateTime, CloudStreet.Reporting.Constants.AlignmentH.Left, "Timeslot", Nothing, System.Drawing.Color.Black, Nothing, "{0:HH\:mm}", False, Nothing)

        ' The procedure column keeps the default width and alignment, while the two numeric
        ' columns that follow are centred and fixed at 150.
        timeoutgrid_gs.AddColumn(ErrorLog_SQLTimeoutList.Fields.EVENTNAME, CloudStreet.Reporting.Constants.ColumnType.TextBox, CloudStreet.Reporting.Constants.ColumnSummaryType.None, Nothing, "Procedure", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        timeoutgrid_gs.AddColumn(ErrorLog_SQLTimeoutList.Fields.QUERYTIMEOUT, CloudStreet.Reporting.Constants.ColumnType.TextBox, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Center, "Query Timeout (secs)", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        timeoutgrid_gs.AddColumn(ErrorLog_SQLTimeoutList.Fields.TIMEOUTCOUNT, CloudStreet.Reporting.Constants.ColumnType.TextBox, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Center, "No of Timeouts", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        _report.AddSection(timeoutgrid_gs, CloudStreet.Reporting.Constants.SpacerType.Standard)
    End Sub
End Class
End Namespace
