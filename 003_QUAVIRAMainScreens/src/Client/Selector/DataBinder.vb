' Loads the selector's values and its grid from the configuration's fields and spawn parameters.
' RefreshControls copies the spawn ClientID in, and RefreshTabFilters_MainTab sets the three
' filters. Refresh_Grid decides whether to query Client_Search, fills the grid and, on first load,
' selects the preset client. It can call back into BusinessLogic.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security

Namespace Client.Selector
Public Class DataBinder

    Property IsDirty As Boolean = False

    ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()
            ' For example, with no ClientID, empty search text, no filter selected and
            ' IsDisplayOnLoad False, the grid is disabled without a query; any one of these set
            ' enables it.
            If Not .ClientID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
            Else
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Write
                ' A query runs unless this is the first show with no ClientID and no search text,
                ' and IsDisplayOnLoad forces it anyway. So on first show a selected filter alone
                ' enables the grid without loading it.
                If Not (Not .ClientID.HasValue AndAlso .SearchTextBox.Value Is Nothing AndAlso
                        Not _cfg.IsInitialised) OrElse
                   _cfg.IsDisplayOnLoad Then
                    Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.Client_Search.Get(.SearchTextBox.Value, .ClientID, , .Main_IsActiveFilter, .Main_IsNotAnonymousFilter, .Main_IsNotWWAgencyFilter)
                    ' A failed lookup becomes a ScreenDataException, which the calling event
                    ' handler or Refresh catches.
                    If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
                    ' On first load with a preset client, the search box shows that client's name.
                    ' If the query found no row, the text is cleared and the search handler runs,
                    ' which drops ClientID and reloads the grid when the text counts as changed.
                    If .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
                        if not .Grid.CurrentRow is nothing then
                            .Grid.SelectRow(.ClientID)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientName)
                        else
                            .SearchTextBox.Value = nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        end if
                    End If
                End If
            End If
            .Grid.ApplyPermissionType()
            ' This is cleared after every refresh, so SearchTextBox_Validated requeries only on a
            ' later filter change.
            .HasFiltersChanged = False
        End With

    End Sub

    Public Sub RefreshTabFilters_MainTab()
        Try
            With _cfg.Fields
                'Init Filters
                If Not _cfg.IsInitialised Then
                    .Main_IsActiveFilter = False
                    .Main_IsNotAnonymousFilter = False
                    .Main_IsNotWWAgencyFilter = False
                End If

                If Not _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsActiveFilter = False
                If _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive
                If Not _cfg.SpawnParameters.Main_IsNotAnonymous.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotAnonymousFilter = False
                If _cfg.SpawnParameters.Main_IsNotAnonymous.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotAnonymousFilter = _cfg.SpawnParameters.Main_IsNotAnonymous
                If Not _cfg.SpawnParameters.Main_IsNotWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotWWAgencyFilter = False
                If _cfg.SpawnParameters.Main_IsNotWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotWWAgencyFilter = _cfg.SpawnParameters.Main_IsNotWWAgency
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.GeneralError,,ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            Settings.WFSV.IsSuppressEvents = True
            'reset fields if initial screen setup
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .ClientName = Nothing
                .SearchTextBox.Value = Nothing
            End If
            'set screen values
            .ClientID = _cfg.SpawnParameters.ClientID

            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            Return False
        End With
    End Function

End Class
End Namespace
