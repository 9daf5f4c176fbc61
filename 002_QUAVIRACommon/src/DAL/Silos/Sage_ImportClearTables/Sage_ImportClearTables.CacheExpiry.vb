Namespace DAL.Silos.Sage_ImportClearTables
    ''' <summary>
    ''' Called from the Finally in API.Execute, so it runs whether the proc succeeded or failed.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' A silo specific invocation method that expires cache based on 
        ''' the proc that performs the processing of the silo's parent table.
        ''' This method is located within the CacheExpiry class at the 
        ''' silo specific level (ie: CacheExpiry.ExpireProcessRelatedCache())
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub
    End Class
End Namespace
