Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SupplierPrice_List
  ''' <summary>
  ''' Has no members; entries expire through their own ExpiryDateTime.
  ''' </summary>
  Public Class CacheExpiry

  End Class
End Namespace
