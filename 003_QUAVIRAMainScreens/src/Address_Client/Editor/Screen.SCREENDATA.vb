' Holds one module-wide cache item and reports whether it is still usable, dropping it once the
' data layer no longer has it or its expiry time has passed.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.UserControls
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers


Imports CloudStreet.WinForms.Helpers


Namespace Address_Client.Editor


  Module SCREENDATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem


    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then
        Return False
      End If

      Dim cacheData As Boolean = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address.CacheExists(CacheItem.CacheItemID)

      ' Clearing the item here makes later calls return False at the first check without querying
      ' the data layer.
      If Not cacheData Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function

  End Module

End Namespace
