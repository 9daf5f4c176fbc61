' Declares an empty CacheExpiry class in the location list namespace, with no members or
' behaviour.
Imports QUAVIRA.Common.DAL.Intersilo.Location_List
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.DTO
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Enums
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports System.Linq.Expressions

Namespace DAL.Silos.Location_List
  
  Public Class CacheExpiry
  End Class
  
End Namespace
