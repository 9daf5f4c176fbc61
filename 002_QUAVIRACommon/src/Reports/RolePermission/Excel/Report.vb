' Builds the Role Permissions report: the constructor loads the user-role security list for an
' optional security group and user role and throws if the load fails. GenerateReport then wraps
' that data in an A4 landscape report with one four-column text grid.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Silos

Namespace Reports.RolePermission.Excel
Public Class Report
  Implements IReport

  Private _report As CloudStreetReport

  Private ReadOnly _userRoleID As Integer?
  Private ReadOnly _securityGroupID As Integer?
  Private ReadOnly _dBUserRoleSecurity_ListCacheItem As DAL.Framework.CacheItem

  ''' <summary>
  ''' Constructor
  ''' </summary>
  Public Sub New(UserRoleID As Integer?, SecurityGroupID As Integer?)

    _userRoleID = UserRoleID
    _securityGroupID = SecurityGroupID

    ' Load from cache / database
    _dBUserRoleSecurity_ListCacheItem = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.Get(_securityGroupID, _userRoleID)

    ' The Get call above takes the security group before the user role, the reverse of the
    ' constructor; both are Integer?, so swapping them would still compile.
    If Not (_dBUserRoleSecurity_ListCacheItem.Success) Then Throw New Structures.CacheItemException(_dBUserRoleSecurity_ListCacheItem)
  End Sub

  ''' <summary>
  ''' Generate CloudStreetReport
  ''' </summary>
  Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

    _report = New CloudStreetReport(PageTypes.A4_Landscape, _dBUserRoleSecurity_ListCacheItem.Data)
    ' Must run after _report is assigned, because the grid method reads _report.PageType.
    DBUserRoleSecurity_ListGrid()
    Return _report

  End Function

  Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
    Get
      Return "Role Permissions Report"
    End Get
  End Property
#Region " Report Sections "

  ''' <summary>
  ''' DBUserRoleSecurity_ListGrid
  ''' </summary>
  Private Sub DBUserRoleSecurity_ListGrid()

    Dim grid As New GridSection(_report.PageType, _
                                _dBUserRoleSecurity_ListCacheItem.Data, _
                                AbstractBorderType.Grid, _
                                False, 8)

    ' All four columns are plain text with no summaries.
    grid.AddColumn(DBUserRoleSecurity_List.Fields.USERROLENAME, ColumnType.Text, , , "User Role")
    grid.AddColumn(DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME, ColumnType.Text, , , "Security Group")
    grid.AddColumn(DBUserRoleSecurity_List.Fields.PERMISSIONTYPENAME, ColumnType.Text, , , "Permission Type")
    grid.AddColumn(DBUserRoleSecurity_List.Fields.LASTUPDATEDTEXT, ColumnType.Text, , , "Last Updated By")
    _report.AddSection(grid, SpacerType.Medium)

  End Sub

#End Region

End Class
End Namespace
