' Produces an A4 landscape user listing. The constructor stores the filters and loads the matching
' users through the data layer at once, throwing if the load does not succeed. GenerateReport then
' wraps those loaded rows in a new report and adds a single bordered grid of user columns, so the
' report is constructed once and then generated from data already fetched.
Imports CloudStreet.Reporting.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Reports.DBUser.Excel
Public Class Report
  Implements CloudStreet.Reporting.Interfaces.IReport

  ''' <summary>
  ''' Assigned only in GenerateReport. DBUser_ListGrid reads its PageType, so this must be set
  ''' before the grid is built.
  ''' </summary>
  Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport
  Private ReadOnly _dBSearchText As String
  Private ReadOnly _userRoleID As Integer?
  Private ReadOnly _isCompositeActive As Boolean
  Private ReadOnly _isNotSystem As Boolean
  Private ReadOnly _dBUser_ListCacheItem As CacheItem

  Public ReadOnly Property DocumentFileName As String = "Users Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
  Public Sub New(ByVal DBSearchText As String, ByVal UserRoleID As Integer?, ByVal IsCompositeActive As Boolean, ByVal IsNotSystem As Boolean)
    MyBase.New()
    _dBSearchText = DBSearchText
    _userRoleID = UserRoleID
    _isCompositeActive = IsCompositeActive
    _isNotSystem = IsNotSystem
    ' The filters go to Get in a different order from the constructor's. Two of them are Boolean,
    ' so swapping them would still compile but would filter the wrong way.
    _dBUser_ListCacheItem = RENNONOR.DataLayer.DBUser_List.Get(_dBSearchText, _isNotSystem, _userRoleID, _isCompositeActive)
    ' Throwing here means no instance ever holds a failed load, which is why GenerateReport uses
    ' Data without checking Success again.
    If Not _dBUser_ListCacheItem.Success Then Throw New Structures.CacheItemException(_dBUser_ListCacheItem, False, False)
  End Sub

  Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
    ' Each call replaces _report with a fresh report over the same loaded rows, so repeated calls
    ' do not stack grids onto one report.
    _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _dBUser_ListCacheItem.Data)
    DBUser_ListGrid()
    Return _report
  End Function

#Region "DBUser_ListGrid"
  Private Sub DBUser_ListGrid()
    Dim g As New CloudStreet.Reporting.Sections.GridSection(_report.PageType, _dBUser_ListCacheItem.Data, AbstractBorderType.OutlineGrid)
    g.AddColumn(DBUser_List.Fields.USERNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Username", , , 60)
    g.AddColumn(DBUser_List.Fields.DISPLAYNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Display Name", , , 130)
    g.AddColumn(DBUser_List.Fields.USERINITIALS, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Initials", , , 60)
    g.AddColumn(DBUser_List.Fields.USERROLENAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "User Role", , , 100)
    g.AddColumn(DBUser_List.Fields.EMAILADDRESS, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Email Address")
    g.AddColumn(DBUser_List.Fields.OFFICEPHONE, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Office Phone", , , 100)
    g.AddColumn(DBUser_List.Fields.ISALLLOCKED, COLUMNTYPE__CHECKBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__CENTER, "Locked?", , , 60)
    g.AddColumn(DBUser_List.Fields.ISTESTSYSTEMUSER, COLUMNTYPE__CHECKBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__CENTER, "Test System User?", , , 60)
    ' Shows a two-digit day, abbreviated month name, four-digit year and 24-hour time. The vbCrLf
    ' splits the header over two lines.
    g.AddColumn(DBUser_List.Fields.LASTLOGINDATETIME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__CENTER, "Last Login" & vbCrLf & "Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
    g.AddColumn(DBUser_List.Fields.USERSTATUSNAME, COLUMNTYPE__TEXTBOX, COLUMNSUMMARYTYPE__NONE, ALIGNMENTH__LEFT, "Status", , , 150)
    _report.AddSection(g, CloudStreet.Reporting.Constants.SpacerType.SingleLine)
  End Sub
#End Region

End Class
End Namespace
