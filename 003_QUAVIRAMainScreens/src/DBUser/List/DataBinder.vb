Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace DBUser.List
    ''' <summary>
    ''' Loads the user grid from the filters, and the user-role filter list.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' When True, Configuration.Refresh reloads the main filters even after initialisation.
        ''' Nothing in this class sets it.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' The query uses the search text, IsNotSystemFilter, the selected role and the active box.
        ''' An unset active box counts as False through GetValueOrDefault.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUser_List.Get(.DBSearchTextFilterTextBox.Value, .IsNotSystemFilter, .UserRoleIDFilterComboBox.SelectedValue, .IsCompositeActiveFilterCheckBox.IsChecked.GetValueOrDefault)
                ' On failure the grid keeps its old rows. The exception reaches
                ' Configuration.Refresh, which turns it into abort-and-close.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                ' After a load, the grid is marked clean and its permissions are applied again.
                .Grid.IsDirty = False
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events stay suppressed across the whole body, and Finally restores them even
                ' when the role load throws. Setting filter values from code therefore fires no
                ' change handlers.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first load the filters take their defaults: active users only, system users left out.
                If Not _cfg.IsInitialised Then
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .UserRoleIDFilterComboBox.SelectedValue = Nothing
                    .IsCompositeActiveFilterCheckBox.IsChecked = True
                    .IsNotSystemFilter = True
                End If

                ' The role list is reloaded on every call and stored in FILTER_PANEL_DATA, where
                ' IsValid later checks it for expiry.
                FILTER_PANEL_DATA.UserRoleID_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(True, Nothing, False)
                If Not FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM, False, False)
                .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, QUAVIRA.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)
                ' A caller (the role list) may open the list on one role.
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.UserRoleID.HasValue Then .UserRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.UserRoleID

                Finally
                WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Every filter combination may be listed.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            ' Because this always returns True, Configuration.Refresh never hides the content on
            ' account of the filters.
            Return True
        End Function

    End Class
End Namespace
