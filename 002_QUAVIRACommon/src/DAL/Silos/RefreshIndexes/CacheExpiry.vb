Namespace DAL.Silos.RefreshIndexes
Public Class CacheExpiry

    ''' <summary>
    ''' Called after every index refresh, success or failure.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        REM There is currently no related cache to an index re-build
    End Sub

End Class
End Namespace
