Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.RefreshIndexes
Partial Public Class CacheItem
    Inherits Framework.CacheItem
End Class
End Namespace
