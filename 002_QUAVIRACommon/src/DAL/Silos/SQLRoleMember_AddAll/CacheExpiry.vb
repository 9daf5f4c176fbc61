' Its one method has an empty body, so calls change nothing.
Namespace DAL.Silos.SQLRoleMember_AddAll
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
End Class
End Namespace
