' Declares the CacheExpiry class, which has no members.
Namespace DAL.Silos.PickList_List
Public Class CacheExpiry
End Class
End Namespace
