Namespace DAL.Silos.SQLRoleMember_DropAll
Public Class CacheExpiry
    ''' <summary>
    ''' Execute calls this from its Finally on every run. Role membership is held by the server,
    ''' not in any cached list, so no cache is cleared.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
End Class
End Namespace
