' Builds a landscape A4 client statement list report for the CloudStreet reporting framework. The
' constructor stores the filter values and fetches the matching statement rows at once, throwing
' if the fetch fails. GenerateReport then wraps those rows in a new report object and adds a
' single grid section that lays out the columns. Filtering happens only during construction, so a
' report with different filters needs a new instance.
Namespace Reports.ClientStatementList.Excel
    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Set only by GenerateReport and read by ClientStatement_ListGrid for its page type and to
        ''' receive the grid, so the grid method must not run before GenerateReport has assigned it.
        ''' </summary>
        Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _clientTypeID As Integer?
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _accountManagerUID As Integer?
        Private ReadOnly _lastSaleLocationID As Integer?
        Private ReadOnly _filterDirectDebitScheduleTypeID As Integer?
        Private ReadOnly _fromDate As Date?
        Private ReadOnly _toDate As Date?
        Private ReadOnly _hasPositiveStatementBalance As Boolean
        Private ReadOnly _isWWAgency As Boolean
        Private ReadOnly _isNotWWAgency As Boolean
        Private ReadOnly _isNotSent As Boolean
        ''' <summary>
        ''' Holds the fetched rows for the lifetime of the instance, so every GenerateReport call
        ''' renders the same data without querying again.
        ''' </summary>
        Private ReadOnly _clientStatement_ListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String = "Client Statements Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal DBSearchText As String, ByVal ClientTypeID As Integer?, ByVal ClientID As Integer?, ByVal AccountManagerUID As Integer?, ByVal LastSaleLocationID As Integer?, ByVal FilterDirectDebitScheduleTypeID As Integer?, ByVal FromDate As Date?, ByVal ToDate As Date?, ByVal HasPositiveStatementBalance As Boolean, ByVal IsWWAgency As Boolean, ByVal IsNotWWAgency As Boolean, ByVal IsNotSent As Boolean)
            _dBSearchText = DBSearchText
            _clientTypeID = ClientTypeID
            _clientID = ClientID
            _accountManagerUID = AccountManagerUID
            _lastSaleLocationID = LastSaleLocationID
            _filterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
            _fromDate = FromDate
            _toDate = ToDate
            _hasPositiveStatementBalance = HasPositiveStatementBalance
            _isWWAgency = IsWWAgency
            _isNotWWAgency = IsNotWWAgency
            _isNotSent = IsNotSent

            ' The arguments are passed by position in a different order from the constructor's
            ' parameters (dates come before the client ID, and the two agency flags are swapped).
            ' Any change to this call must be matched against the Get signature, not the
            ' constructor.
            _clientStatement_ListCacheItem = Helpers.RENNONOR.DataLayer.ClientStatement_List.Get(_dBSearchText, _fromDate, _toDate, _clientID, _clientTypeID, _isNotSent, _filterDirectDebitScheduleTypeID, _isNotWWAgency, _isWWAgency, _accountManagerUID, _lastSaleLocationID, _hasPositiveStatementBalance, False)
            ' Because the check is in the constructor, a failed fetch means no instance exists,
            ' and GenerateReport never sees an unsuccessful cache item.
            If Not _clientStatement_ListCacheItem.Success Then Throw New Structures.CacheItemException(_clientStatement_ListCacheItem, False, False)
        End Sub

        Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
            ' Each call replaces any earlier report with a fresh one over the same cached data, so
            ' calling GenerateReport twice returns two separate objects rather than adding a
            ' second grid to the first.
            _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _clientStatement_ListCacheItem.Data)
            ' Must follow the assignment above, since the grid reads _report.PageType and is added
            ' to _report.
            ClientStatement_ListGrid()
            Return _report
        End Function

        Private Sub ClientStatement_ListGrid()
            ' Every column below binds by field name to this same data, so a field renamed in the
            ' data layer must also be renamed here.
            Dim _grid As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _clientStatement_ListCacheItem.Data)
            ' The vbCrLf in a header splits it over two lines, which keeps the fixed widths
            ' narrow. The last numeric argument sets that width.
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.STATEMENTNOTEXT, CloudStreet.Reporting.Constants.ColumnType.String, , , "Statement" & vbCrLf & "No", , , 70)
            ' The column type is String, but the format pattern still renders the value as a day,
            ' abbreviated month and four-digit year.
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.STATEMENTDATE, CloudStreet.Reporting.Constants.ColumnType.String, , CloudStreet.Reporting.Constants.AlignmentH.Center, "Statement Date", , , 70, , , "{0:dd MMM yyyy}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.CLIENTNAME, CloudStreet.Reporting.Constants.ColumnType.String, , , "Client", , , 120)
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.CLIENTTYPENAME, CloudStreet.Reporting.Constants.ColumnType.String, , , "Client" & vbCrLf & "Type", , , 60)
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, CloudStreet.Reporting.Constants.ColumnType.String, , , "Account" & vbCrLf & "Manager", , , 100)
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.LASTSALELOCATIONNAME, CloudStreet.Reporting.Constants.ColumnType.String, , , "Last Sale Depot" & vbCrLf & "(Non-web)", , , 90)
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.DIRECTDEBITSCHEDULETYPENAME, CloudStreet.Reporting.Constants.ColumnType.String, , , "Direct Debit" & vbCrLf & "Type", , , 120)
            ' The "{0:c2}" format shows amounts as currency with two decimals, so 1234.5 shows as
            ' 1,234.50 with the current culture's symbol and separators. This column and the
            ' receipts column carry no summary, so they have no total row.
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.SALETOTAL, CloudStreet.Reporting.Constants.ColumnType.Numeric2, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Total" & vbCrLf & "Sales", , , 90, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.RECEIPTTOTAL, CloudStreet.Reporting.Constants.ColumnType.Numeric2, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Total" & vbCrLf & "Receipts", , , 90, , , "{0:c2}")
            ' The balance and the five ageing columns that follow use ColumnSummaryType.Sum, so
            ' the grid totals each of them across all rows.
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.STATEMENTBALANCE, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Statement" & vbCrLf & "Balance", , , 90, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.AGECURRENT, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "30 days" & vbCrLf & "or less", , , 70, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.AGE30DAYS, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "30-60" & vbCrLf & "days", , , 70, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.AGE60DAYS, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "60-90" & vbCrLf & "days", , , 70, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.AGE90DAYS, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "90-120" & vbCrLf & "days", , , 70, , , "{0:c2}")
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.AGEOLDERDAYS, CloudStreet.Reporting.Constants.ColumnType.Numeric2, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "120+" & vbCrLf & "days", , , 70, , , "{0:c2}")
            ' Uses the Boolean column type rather than a format string, so how it is displayed
            ' depends on the grid section's handling of that type.
            _grid.AddColumn(DAL.Silos.ClientStatement_List.Fields.ISSENT, CloudStreet.Reporting.Constants.ColumnType.Boolean, , CloudStreet.Reporting.Constants.AlignmentH.Center, "Sent?", , , 50)

            _report.AddSection(_grid, 4)
        End Sub
    End Class
End Namespace
