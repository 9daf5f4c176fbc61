' Tracks the cache entries behind the supplier type and currency filter lists and decides whether
' they can still be used. IsValid checks each list only when its combo box has the NoCheck
' permission type. A missing entry, an entry the data layer no longer holds, or one at or past its
' expiry time makes it return False. A stale entry is cleared before returning.
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common

Namespace Supplier.List

    Friend Module FILTER_PANEL_DATA

        Public Property SupplierTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property CurrencyID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' Any other permission type on this combo box skips the supplier type check entirely,
            ' so a stale entry cannot make it fail.
            If fields.SupplierTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.NoCheck Then
                If SupplierTypeID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheExists(SupplierTypeID_CACHEITEM.CacheItemID) _
                Or Now >= SupplierTypeID_CACHEITEM.ExpiryDateTime Then

                    ' Clearing the entry means later calls fail at the Nothing check until a fresh
                    ' entry is assigned.
                    SupplierTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.CurrencyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.NoCheck Then
                If CurrencyID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) _
                Or Now >= CurrencyID_CACHEITEM.ExpiryDateTime Then

                    CurrencyID_CACHEITEM = Nothing

                    Return False
                End If
            End If


            Return True
        End Function

    End Module

End Namespace
