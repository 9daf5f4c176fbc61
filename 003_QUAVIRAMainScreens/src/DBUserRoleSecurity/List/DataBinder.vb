Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace DBUserRoleSecurity.List
    ''' <summary>
    ''' Loads the role permission rows for the chosen role and group, and the two filter lists.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' The rows are fetched with the group selection first and the role selection second, in
        ''' that argument order. A failed fetch throws before the grid is touched.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_List.Get(.SecurityGroupIDFilterComboBox.SelectedValue, .UserRoleIDFilterComboBox.SelectedValue)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                ' After the new rows are bound, the grid is marked clean and its permissions are
                ' applied again.
                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                .Grid.IsDirty = False
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events are suppressed so that clearing and re-binding the combos does not fire
                ' their change handlers. The Finally block turns events back on after a throw.
                WFSV.IsSuppressEvents = True
                Try

                ' Selections are cleared only before the first show. Later refreshes keep what the
                ' user picked while the lists are reloaded.
                If Not _cfg.IsInitialised Then
                    .UserRoleIDFilterComboBox.SelectedValue = Nothing
                    .SecurityGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                ' Each list is stored in FILTER_PANEL_DATA so that FILTER_PANEL_DATA.IsValid can
                ' later check it for expiry.
                FILTER_PANEL_DATA.UserRoleID_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(False, Nothing, False)
                If Not FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM, False, False)
                .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, QUAVIRA.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)

                FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM = RENNONOR.DataLayer.DBSecurityGroup.Get(False)
                If Not FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM, False, False)
                .SecurityGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBSecurityGroup.Fields.SECURITYGROUPID, QUAVIRA.Common.DAL.Silos.DBSecurityGroup.Fields.SECURITYGROUPNAME)

                Finally
                WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Every filter combination may be listed.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Return True
        End Function

    End Class
End Namespace
