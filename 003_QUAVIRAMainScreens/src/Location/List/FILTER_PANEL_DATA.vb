' Keeps the cached location-type lookup used by the location list filter panel, and reports
' whether that cache can still be used.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Location.List

    Friend Module FILTER_PANEL_DATA

#Region " PROPERTIES "

        Public Property LocationTypeID_CACHEITEM As CacheItem
#End Region

#Region " METHODS "

        Public Function IsValid(fields As Fields) As Boolean

            ' Only checked when the combo box is enabled; otherwise the cache counts as valid even
            ' when it is Nothing.
            If fields.LocationTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                If LocationTypeID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not RENNONOR.DataLayer.LocationType.CacheExists(LocationTypeID_CACHEITEM.CacheItemID) Or LocationTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' Cleared so that later calls fail at once on the Nothing test instead of
                    ' asking the data layer again.
                    LocationTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region

    End Module
End Namespace
