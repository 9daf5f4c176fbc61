Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace StockTake.List
    ''' <summary>
    ''' Holds the location list cache item shared by the filter panel and checks whether it can
    ''' still be used. IsValid checks only when the location combo has Full permission, and then
    ''' returns False and drops the item when it is missing, gone from the data layer's cache, or
    ''' expired at or before now.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        Public Property LocationID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
End Namespace
