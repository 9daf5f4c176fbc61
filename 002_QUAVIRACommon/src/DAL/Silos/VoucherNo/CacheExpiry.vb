' Declares CacheExpiry for VoucherNo as a class with no members yet.
Namespace DAL.Silos.VoucherNo
Public Class CacheExpiry

End Class
End Namespace
