Namespace DAL.Silos.ProductType
''' <summary>
''' Has no members; expiry checks in API.Get read each item's ExpiryDateTime.
''' </summary>
Public Class CacheExpiry


End Class
End Namespace
