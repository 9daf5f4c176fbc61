' Column names of the simple user list result, read by the row filter in CacheItem.ApplyLinq.
Namespace DAL.Silos.DBUser_SimpleList
Public Module Fields

    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public ISACCOUNTMANAGER As String = "ISACCOUNTMANAGER"
    Public ISACTIVE As String = "ISACTIVE"

End Module
End Namespace
