Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace StockTake.Details
    ''' <summary>
    ''' Shared cache state for the stock take details filters. Only the stock location and count-by
    ''' combos are tracked, and each is checked only while its combo has Full permission.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        Public Property StockLocationID_CACHEITEM As CacheItem
        Public Property CountByUID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' A combo with any other permission is skipped. With both combos restricted, the
            ' method returns True without looking at either cache item.
            If fields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If StockLocationID_CACHEITEM Is Nothing Then Return False
                ' A missing or expired entry (expiry at or before now) is cleared, so the next
                ' call stops at the Nothing test. A failure here returns before the count-by combo
                ' is checked.
                If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) Or StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    StockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CountByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                ' Example: with the stock location combo restricted and the count-by combo at Full
                ' with no cache item, the result is False.
                If CountByUID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(CountByUID_CACHEITEM.CacheItemID) Or CountByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CountByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
End Namespace
