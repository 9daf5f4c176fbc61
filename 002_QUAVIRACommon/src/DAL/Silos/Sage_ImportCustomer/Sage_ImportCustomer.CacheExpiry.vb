Namespace DAL.Silos.Sage_ImportCustomer
    ''' <summary>
    ''' Called from the Finally in API.Save, so it runs after every customer save, successful or
    ''' not.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' A silo specific invocation method that expires cache based on 
        ''' the proc that performs the load into the silo's parent table.
        ''' This method is located within the CacheExpiry class at the 
        ''' silo specific level (ie: CacheExpiry.ExpireSaveRelatedCache())
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
        End Sub
    End Class
End Namespace
