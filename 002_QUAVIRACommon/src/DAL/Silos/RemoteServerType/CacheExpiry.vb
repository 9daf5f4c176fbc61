' Declares CacheExpiry as a class with no members or behaviour.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.RemoteServerType
Public Class CacheExpiry

End Class
End Namespace
