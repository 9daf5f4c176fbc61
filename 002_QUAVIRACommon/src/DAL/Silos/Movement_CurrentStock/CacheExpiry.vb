' Declares the CacheExpiry class, which has no members, fields or behaviour.
Namespace DAL.Silos.Movement_CurrentStock
Public Class CacheExpiry
End Class
End Namespace
