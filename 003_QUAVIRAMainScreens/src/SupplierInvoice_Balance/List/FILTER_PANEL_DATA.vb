' Keeps the supplier-type cache entry for the filter panel and reports whether it is still usable,
' clearing it once stale.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports EXT = CloudStreet.WinForms.Extensions

Namespace SupplierInvoice_Balance.List
    Module FILTER_PANEL_DATA
        Public Property SupplierTypeID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            With fields
                ' The cache is checked only when the combo box is allowed; otherwise the panel is
                ' valid without one.
                If .SupplierTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed Then
                    If SupplierTypeID_CACHEITEM Is Nothing Then Return False
                    ' An entry missing from the data layer or expiring at or before now is
                    ' cleared, so later calls return False at once.
                    If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheExists(SupplierTypeID_CACHEITEM.CacheItemID) Or Date.Compare(SupplierTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                        SupplierTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End With

            Return True
        End Function
    End Module
End Namespace
