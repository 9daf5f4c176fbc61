' Builds a client list grid report from a filtered client query. The constructor stores the search
' text, optional IDs and Boolean flags, then runs the data layer query at once. It throws a
' CacheItemException if the query fails, so a constructed Report always has usable data.
' GenerateReport creates an A4 landscape CloudStreetReport over that data and calls
' Client_ListGrid to add one grid of text and yes/no columns.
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

Namespace Reports.Client.Excel
  Public Class Report
    Implements IReport

    Private _report As CloudStreetReport

    ''' <summary>
    ''' These filter values are read only in the constructor; nothing after the query uses them.
    ''' </summary>
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _clientTypeID, _accountManagerUID, _filterDirectDebitScheduleTypeID As Integer?
    ''' <summary>
    ''' The flags come in opposing pairs such as _isWWAgency and _isNotWWAgency. Both halves of a
    ''' pair are passed through unchanged, and the query decides what setting both or neither means.
    ''' </summary>
    Private ReadOnly _isWWAgency, _isNotWWAgency, _isWooCommerce, _isNotWooCommerce, _isActive, _isNotAnonymous As Boolean

    Private ReadOnly _client_ListCacheItem As CacheItem

    ''' <summary>
    ''' The data layer call that follows takes its arguments by position in a different order from
    ''' this constructor. It passes account manager before client type, puts two Nothing values
    ''' after the account manager, and gives _isNotWWAgency before _isWWAgency. Any change to its
    ''' parameters must follow the Get signature, not this one.
    ''' </summary>
    Public Sub New(DBSearchText As String, ClientTypeID As Integer?, AccountManagerUID As Integer?,
                   FilterDirectDebitScheduleTypeID As Integer?, IsWWAgency As Boolean, IsNotWWAgency As Boolean,
                   IsWooCommerce As Boolean, IsNotWooCommerce As Boolean, IsActive As Boolean, IsNotAnonymous As Boolean)

      _dBSearchText = DBSearchText
      _clientTypeID = ClientTypeID
      _accountManagerUID = AccountManagerUID
      _filterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
      _isWWAgency = IsWWAgency
      _isNotWWAgency = IsNotWWAgency
      _isWooCommerce = IsWooCommerce
      _isNotWooCommerce = IsNotWooCommerce
      _isActive = IsActive
      _isNotAnonymous = IsNotAnonymous
      '----------------------------------------------------------------------------------------------------------------

      _client_ListCacheItem = DataLayer.Client_List.Get(_dBSearchText, _accountManagerUID, Nothing, Nothing,
                                                        _clientTypeID, _isActive, _isNotAnonymous,
                                                        _filterDirectDebitScheduleTypeID,
                                                        _isNotWWAgency, _isWWAgency, _isWooCommerce, _isNotWooCommerce)
      ' A failed query is raised here, so GenerateReport never runs against a missing data set.
      If Not _client_ListCacheItem.Success Then
        Throw New CacheItemException(_client_ListCacheItem, False, False)
      End If
    End Sub


    ''' <summary>
    ''' A new report is created on each call and reuses the data fetched in the constructor.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _client_ListCacheItem.Data)

      Client_ListGrid()

      Return _report
    End Function

    ''' <summary>
    ''' The file name is fixed and does not reflect the filters applied.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Client Report" Implements IReport.DocumentFileName


    Private Sub Client_ListGrid()
      ' The same GridSection settings are used as in the other reports of this kind. Only the data
      ' source and the columns differ.
      Dim gs As New GridSection(_report.PageType, _client_ListCacheItem.Data,
                                AbstractBorderType.FullGridWithHeaderFooterBorder, False, 8, False, Nothing, False, False,
                                "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

      ' Every column in this grid is given an explicit width, e.g. 250 for the client name against
      ' 90 for the narrower flag columns.
      gs.AddColumn(Client_List.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Client", "", Nothing, 250, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.CLIENTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Client Type", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Account Manager", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' vbNewLine in a caption breaks the header over two lines. This lets a long title sit over a
      ' 120-wide column.
      gs.AddColumn(Client_List.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Direct Debit" & vbNewLine & "Type", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.KEYCONTACTFIRSTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Key Contact" & vbNewLine & "First Name", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.KEYCONTACTLASTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Key Contact" & vbNewLine & "Last Name", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.KEYCONTACTEMAIL, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Key Contact Email", "", Nothing, 200, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.MAINDELIVERYTOWN, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Town", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.MAINDELIVERYPOSTCODE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Postcode", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.DEFAULTDELIVERYMETHODNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left,
                   "Default" & vbNewLine & "Delivery Method", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' ColumnType.YesNo renders the Boolean field as a yes/no value rather than as raw text. The
      ' value is centred to match the short header.
      gs.AddColumn(Client_List.Fields.ISSENTSTATEMENTS, ColumnType.YesNo, ColumnSummaryType.None, AlignmentH.Center,
                   "Send" & vbNewLine & "Statements?", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      gs.AddColumn(Client_List.Fields.ISWOOCOMMERCE, ColumnType.YesNo, ColumnSummaryType.None, AlignmentH.Center,
                   "Web" & vbNewLine & "Client?", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
      ' No column here has a summary type other than None, so the grid's summary row has nothing
      ' to total.
      gs.AddColumn(Client_List.Fields.ISWOOCOMMERCEGUEST, ColumnType.YesNo, ColumnSummaryType.None, AlignmentH.Center,
                   "Ordered as" & vbNewLine & "Web Guest?", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False,
                   Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)


      ' The grid is attached only once all thirteen columns are defined.
      _report.AddSection(gs, SpacerType.Standard)
    End Sub

  End Class
End Namespace
