' Declares an empty CacheExpiry class for the sales order editor; it has no members.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.WebSocket

Namespace DAL.Silos.SalesOrder_Editor

Public Class CacheExpiry
End Class

End Namespace
