' Declares CacheExpiry, a public class with no members.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.ContactLog_List
Public Class CacheExpiry
End Class
End Namespace
