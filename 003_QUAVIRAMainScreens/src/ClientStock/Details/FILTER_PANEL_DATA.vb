Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace ClientStock.Details
Module FILTER_PANEL_DATA

    Public Property LocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Whether the filter combos' cached lists are still there and unexpired; only combos the user may use are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If DirectCast(fields.LocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
