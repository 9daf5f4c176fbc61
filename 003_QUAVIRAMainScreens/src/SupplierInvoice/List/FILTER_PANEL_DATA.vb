' Checks whether the cached currency data behind the currency filter can still be reused, and
' drops a stale reference so that callers reload it.
Imports CloudStreet.WinForms.Models
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SupplierInvoice.List

    Friend Module FILTER_PANEL_DATA

        Public Property CurrencyID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            ' Only a combo box with granted permission needs the cache; without that permission
            ' the check passes even with no cache item.
            If fields.CurrencyIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Granted Then
                If CurrencyID_CACHEITEM Is Nothing Then
                    Return False
                End If
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module
End Namespace
