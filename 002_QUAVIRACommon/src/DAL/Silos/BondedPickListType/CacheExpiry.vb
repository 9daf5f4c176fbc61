' Declares a CacheExpiry class for BondedPickListType that has no members.
Namespace DAL.Silos.BondedPickListType
Public Class CacheExpiry


End Class
End Namespace
