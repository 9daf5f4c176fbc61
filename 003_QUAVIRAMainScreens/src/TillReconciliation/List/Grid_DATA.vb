Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common

Namespace TillReconciliation.List

    ' The DataBinder reaches the grid and filter caches through With blocks, so each is one object
    ' held by this module rather than a module of its own.
    Friend Module ListData

        Public ReadOnly Property Grid_DATA As New GridData

        Public ReadOnly Property FILTER_PANEL_DATA As New FilterPanelData

    End Module

    Friend Class GridData

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation_List.CacheExists(CacheItem.CacheItemID) Or Now >= CacheItem.ExpiryDateTime Then

                CacheItem = Nothing

                Return False
            End If


            Return True
        End Function

    End Class

    Friend Class FilterPanelData

        Public Property LocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ' Only combo boxes with Read permission have their cache checked.
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) _
                Or Now >= LocationID_CACHEITEM.ExpiryDateTime Then

                    LocationID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            Return True
        End Function

    End Class

End Namespace
