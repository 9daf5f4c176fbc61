' Holds the cached data entries behind the payment-method and location filter combo boxes and
' decides whether they can still be used. IsValid checks only the combos whose permission is
' ReadOnly. For each of those, a missing entry, a cache the data layer no longer reports, or a
' reached expiry makes it return False. The latter two also clear the stored entry, so later calls
' keep returning False until the property is set again.
Option Strict On
Option Explicit On

Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt.List
  Module FILTER_PANEL_DATA

    Public Property PaymentMethodID_CACHEITEM As CacheItem
    Public Property LocationID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

      ' Editable combos skip this check, so their cache entry may be Nothing without failing
      ' validation.
      If fields.PaymentMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly Then

        If PaymentMethodID_CACHEITEM Is Nothing Then
          Return False
        End If
        ' An expiry exactly equal to DateTime.Now already counts as expired, because Compare
        ' returns 0 and the test is <= 0.
        If Not RENNONOR.DataLayer.PaymentMethod.CacheExists(PaymentMethodID_CACHEITEM.CacheItemID) Or Date.Compare(PaymentMethodID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
          PaymentMethodID_CACHEITEM = Nothing
          Return False
        End If

      End If

      If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly Then

        If LocationID_CACHEITEM Is Nothing Then
          Return False
        End If
        If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) Or Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
          LocationID_CACHEITEM = Nothing
          Return False
        End If

      End If

      Return True
    End Function

  End Module
End Namespace
