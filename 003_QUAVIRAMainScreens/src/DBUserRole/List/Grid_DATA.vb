' Holds the user role list's cached grid data between refreshes; IsValid reports whether it is
' still usable and drops it once the data layer no longer has it or it has expired.
Imports Telerik.WinControls.UI

Imports CloudStreet.DAL.Silos
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common

Namespace DBUserRole.List
Module Grid_DATA
  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    If RENNONOR.DataLayer.DBUserRole.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function

End Module
End Namespace
