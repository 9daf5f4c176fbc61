' Declares an empty class in the supplier-list namespace.
Option Explicit On
Option Infer Off
Option Strict On

Namespace DAL.Silos.Supplier_List

  Public Class CacheExpiry

  End Class

End Namespace
