' Declares an empty class for the system date-time cache, with no members.
Namespace DAL.Silos.SysDateTime
Public Class CacheExpiry


End Class
End Namespace
