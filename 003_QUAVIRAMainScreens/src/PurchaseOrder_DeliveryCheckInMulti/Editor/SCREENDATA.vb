' Holds the purchase-order cache entry that DataBinder reads; IsValid checks that it still exists
' and has not expired, dropping it if not.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports ent = QUAVIRA.Common.DAL.Helpers.Entity
Imports util = QUAVIRA.Common.DAL.Framework

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Module SCREENDATA
  Public Property CacheItem As util.CacheItem

  Public Function IsValid () As Boolean
    If CacheItem Is Nothing Then Return False
    ' Or evaluates both tests; an expiry equal to now already counts as expired.
    If Not RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now()) <= 0 Then
      CacheItem = Nothing
      Return False
    Else
      Return True
    End If
  End Function

End Module
End Namespace
