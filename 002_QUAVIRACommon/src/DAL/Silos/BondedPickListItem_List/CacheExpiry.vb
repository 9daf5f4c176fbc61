' Declares CacheExpiry with no members, so it holds no state or behaviour.
Namespace DAL.Silos.BondedPickListItem_List
Public Class CacheExpiry

End Class
End Namespace
