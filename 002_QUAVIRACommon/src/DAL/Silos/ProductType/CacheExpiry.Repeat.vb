Namespace DAL.Silos.ProductType
''' <summary>
''' Has no members; expiry checks in API.Get read each item's ExpiryDateTime.
''' </summary>
Partial Public Class CacheExpiry


End Class
End Namespace
