Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common

Namespace TillReconciliation.List

    Friend Module FILTER_PANEL_DATA

        Public Property LocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ' Only combo boxes with Read permission have their cache checked.
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) _
                Or Now >= LocationID_CACHEITEM.ExpiryDateTime Then

                    LocationID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            Return True
        End Function

    End Module

End Namespace
