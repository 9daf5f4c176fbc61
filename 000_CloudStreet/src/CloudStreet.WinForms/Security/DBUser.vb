Namespace CloudStreet.WinForms.Security

  ''' <summary>
  ''' The signed-in user (WFSV.CurrentUser).
  ''' </summary>
  Public Class DBUser
    Public Property UserID As Integer?
    Public Property UserRoleID As Integer?
    Public Property DatabaseID As Integer?
    Public Property UserName As String
    Public Property DisplayName As String
    Public Property UserRole As String
    Public Property EmailAddress As String
    Public Property IsTemporaryPassword As Boolean
    ''' <summary>
    ''' ControlPermissions reads this; while it is Nothing, no security group limits any control.
    ''' </summary>
    Public Property SecurityContext As SecurityContext
  End Class

End Namespace
