' Tracks the cached delivery-location list behind the filter panel's location combo box in a
' module-wide property. IsValid reports whether that cache can still be reused and drops it once
' stale.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework

Namespace PurchaseOrder_DeliveryCheckIn.List

   Module FILTER_PANEL_DATA

#Region " cacheitem "

      Public Property DeliveryLocationID_CACHEITEM As CacheItem

      Function IsValid(fields As Fields) As Boolean

         ' Only the read-single-select permission depends on the cache; any other permission type
         ' is treated as valid without checking.
         If fields.DeliveryLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadSingleSelect Then
            If DeliveryLocationID_CACHEITEM Is Nothing Then Return False

            Dim dtNow As DateTime = DateTime.Now
            ' A cache the data layer no longer holds, or one whose expiry equals or precedes now,
            ' counts as stale.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DeliveryLocationID_CACHEITEM.CacheItemID) _
           OrElse DeliveryLocationID_CACHEITEM.ExpiryDateTime <= dtNow Then

               ' Clearing the item makes the next call fail early at the Nothing test.
               DeliveryLocationID_CACHEITEM = Nothing
               Return False
            End If
         End If

         Return True
      End Function

#End Region

   End Module
End Namespace
