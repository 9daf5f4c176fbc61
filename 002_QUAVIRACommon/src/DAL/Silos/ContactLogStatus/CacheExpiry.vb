Namespace DAL.Silos.ContactLogStatus
    ''' <summary>
    ''' Has no members, so cached statuses leave the cache only by expiring in API.Get.
    ''' </summary>
    Public Class CacheExpiry

        'Just a note - the ContactLogStatus cannot be edited or deleted, so no need for cache expiry procedures in here

    End Class
End Namespace
