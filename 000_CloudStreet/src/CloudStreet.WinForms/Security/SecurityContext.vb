Namespace CloudStreet.WinForms.Security

  ''' <summary>
  ''' The user role's grants, from the permissions table (usp_Permissions_GetPermissions): one row per
  ''' security group with its DBPermissionType.
  ''' </summary>
  Public Class SecurityContext

    Private ReadOnly _grants As New Dictionary(Of String, PermissionType)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(permissions As DataTable)
      If permissions Is Nothing Then Exit Sub
      For Each row As DataRow In permissions.Rows
        Dim group = Convert.ToString(row("SECURITYGROUPNAME"))
        If String.IsNullOrEmpty(group) OrElse IsDBNull(row("PERMISSIONTYPEID")) Then Continue For
        Dim granted As PermissionType
        Select Case CInt(row("PERMISSIONTYPEID"))
          ' The DAL's DBPermissionType: 1 FullAccess, 2 ReadOnly, 3 AccessDenied.
          Case QUAVIRA.Common.DAL.Constants.DBPermissionType.FullAccess : granted = PermissionType.Enabled
          Case QUAVIRA.Common.DAL.Constants.DBPermissionType.ReadOnly : granted = PermissionType.ReadOnly
          Case Else : granted = PermissionType.None
        End Select
        ' A group listed more than once keeps its widest grant.
        Dim known As PermissionType
        If Not _grants.TryGetValue(group, known) OrElse granted > known Then _grants(group) = granted
      Next
    End Sub

    ''' <summary>
    ''' Enabled, ReadOnly, or None for a group the role is not granted.
    ''' </summary>
    Public Function GetPermissionType(securityGroup As String, isRefresh As Boolean) As PermissionType
      Dim granted As PermissionType
      If securityGroup IsNot Nothing AndAlso _grants.TryGetValue(securityGroup, granted) Then Return granted
      Return PermissionType.None
    End Function

  End Class

End Namespace
