' Builds a client direct debit grid report, filtered by schedule type, an optional date range and
' four Boolean flags. The constructor queries the data layer immediately and throws a
' CacheItemException if the query fails. GenerateReport then wraps the data in an A4 portrait
' CloudStreetReport and calls Client_DirectDebitListGrid to add a four-column grid. That step must
' follow report creation, because it reads the report's page type.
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

Namespace Reports.ClientDirectDebit.Excel
  Public Class Report
    Implements IReport

    Private _report As CloudStreetReport

    Private ReadOnly _directDebitScheduleTypeID As Integer?
    ''' <summary>
    ''' Either date may be Nothing; both are passed unchanged to the query, which decides how an
    ''' open range is treated.
    ''' </summary>
    Private ReadOnly _dateFrom, _dateTo As DateTime?
    Private ReadOnly _isWWAgency As Boolean
    Private ReadOnly _isNotWWAgency As Boolean
    Private ReadOnly _isNotCredit As Boolean
    Private ReadOnly _isNotZero As Boolean

    Private ReadOnly _client_DirectDebitListCacheItem As CacheItem

    ''' <summary>
    ''' The stored values are used only by the query below. The Get call takes dates first, then
    ''' schedule type, then the credit and zero flags, then _isNotWWAgency before _isWWAgency. This
    ''' order differs from the parameter order here.
    ''' </summary>
    Public Sub New(ByVal DirectDebitScheduleTypeID As Integer?, ByVal DateFrom As DateTime?, ByVal DateTo As DateTime?,
                   ByVal IsWWAgency As Boolean, ByVal IsNotWWAgency As Boolean, ByVal IsNotCredit As Boolean,
                   ByVal IsNotZero As Boolean)

      _directDebitScheduleTypeID = DirectDebitScheduleTypeID
      _dateFrom = DateFrom
      _dateTo = DateTo
      _isWWAgency = IsWWAgency
      _isNotWWAgency = IsNotWWAgency
      _isNotCredit = IsNotCredit
      _isNotZero = IsNotZero
      '----------------------------------------------------------------------------------------------------------------
      _client_DirectDebitListCacheItem = DataLayer.Client_DirectDebitList.Get(_dateFrom, _dateTo,
                                                                              _directDebitScheduleTypeID, _isNotCredit,
                                                                              _isNotZero, _isNotWWAgency, _isWWAgency)
      ' Failure is raised at construction, so a Report instance always carries successful data.
      If Not _client_DirectDebitListCacheItem.Success Then
        Throw New CacheItemException(_client_DirectDebitListCacheItem, False, False)
      End If
    End Sub


    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
      ' Portrait is used here, unlike the landscape client and stock reports, since this grid has
      ' only four columns.
      _report = New CloudStreetReport(PageTypes.A4_Portrait, _client_DirectDebitListCacheItem.Data)

      Client_DirectDebitListGrid()

      Return _report
    End Function

    Public ReadOnly Property DocumentFileName As String = "Client Direct Debits Report" Implements IReport.DocumentFileName


    Private Sub Client_DirectDebitListGrid()
      Dim gs As New GridSection(_report.PageType, _client_DirectDebitListCacheItem.Data,
                                AbstractBorderType.FullGridWithHeaderFooterBorder, False, 8, False, Nothing, False, False,
                                "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

      gs.AddColumn(Client_DirectDebitList.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Client", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_DirectDebitList.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Direct Debit" & vbNewLine & "Type", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' This is the only totalled column. "{0:c2}" shows currency with two decimals in the current
      ' culture, e.g. 1234.5 as "£1,234.50" under a UK culture.
      gs.AddColumn(Client_DirectDebitList.Fields.UNALLOCATEDSALESORDERAMT, ColumnType.Numeric, ColumnSummaryType.Total, AlignmentH.Right,
                   "Invoice Total" & vbNewLine & "Inc VAT", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' The Boolean field is shown as yes/no and centred, and it has no summary.
      gs.AddColumn(Client_DirectDebitList.Fields.HASUNALLOCATEDRECEIPT, ColumnType.YesNo, ColumnSummaryType.None, AlignmentH.Center,
                   "Unallocated" & vbNewLine & "Receipt?", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

      ' The section is added after all columns, completing the single-section report.
      _report.AddSection(gs, SpacerType.Standard)
    End Sub


  End Class
End Namespace
