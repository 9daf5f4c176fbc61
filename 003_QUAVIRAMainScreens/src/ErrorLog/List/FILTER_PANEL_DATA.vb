Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace ErrorLog.List
Module FILTER_PANEL_DATA

    Public Property ErrorTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' The cache is checked only while the combo is Enabled; otherwise the result is True. An item
    ''' that has expired or is no longer held by the data layer is dropped, which forces a filter
    ''' reload.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If DirectCast(fields.ErrorTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If ErrorTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.ErrorType.CacheExists(ErrorTypeID_CACHEITEM.CacheItemID) Or ErrorTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ErrorTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
