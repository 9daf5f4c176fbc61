Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder_GRNIAnalysis.List
Module FILTER_PANEL_DATA

    Public Property CurrencyID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks if the filter panel cache data is valid and useable. Only combos whose permission is Enabled are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If DirectCast(fields.CurrencyIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If CurrencyID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CurrencyID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
