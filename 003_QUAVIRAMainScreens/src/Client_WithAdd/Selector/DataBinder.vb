' Copies screen state into Fields and fills the grid. On first show, Configuration.Refresh calls
' RefreshControls (client and order IDs), then RefreshTabFilters_MainTab (filter flags), then
' Refresh_Grid. Because of this order, the client search sees the spawned client ID and filters.
' Refresh_Grid makes the grid display-only when there is nothing to search for and writable
' otherwise.
Imports QUAVIRA.Common.Structures

Namespace Client_WithAdd.Selector

  Public Class DataBinder

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region " Declarations "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    Public Property IsDirty As Boolean = False

#End Region

#Region " Member Types "
#End Region

#Region " Member Functions "

    Public Sub Refresh_Grid()

      With _cfg.Fields

        ' Clears the permission state from the previous pass before choosing a new runtime
        ' permission.
        .Grid.ControlPermissions.ResetState()

        ' Filters_IsSelected returns False, so this branch runs only when there is no client ID,
        ' no search text and IsDisplayOnLoad is off; in that case no query runs.
        If Not .ClientID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then

          .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.DisplayOnly

        Else

          .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Write

          ' Skips the query only when there is no client ID, no search text, the screen is not
          ' initialised and IsDisplayOnLoad is off.
          If Not (Not .ClientID.HasValue AndAlso .SearchTextBox.Value Is Nothing AndAlso Not _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then
            ' The result goes into the shared Grid_DATA cache, which Configuration clears in
            ' ShowScreen and checks for validity in Refresh.
            Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.Client_Search.Get(.SearchTextBox.Value, .ClientID, .Main_ClientTypeIDFilter, .Main_IsActiveFilter, .Main_IsNotAnonymousFilter, .Main_IsNotWWAgencyFilter, .Main_IsWWAgencyFilter, .Main_ParentClientTypeIDFilter)
            ' A failed search becomes a ScreenDataException, which the caller's Refresh turns into
            ' an abort-and-close.
            If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
            .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
            ' On first load only, preselects the spawned client. For example, a spawned ClientID
            ' of 42 with a non-empty result selects row 42 and puts its ClientName in the search
            ' box. An empty grid clears the search box and runs the validation handler as if the
            ' user had emptied it.
            If .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
              If .Grid.CurrentRow IsNot Nothing Then
                .Grid.SelectRow(.ClientID.Value)
                .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientName)
              Else
                .SearchTextBox.Value = Nothing
                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
              End If
            End If

          End If

        End If

        .Grid.ApplyPermissionType()

        ' The grid now matches the current filters, so the changed flag is cleared.
        .HasFiltersChanged = False

      End With

    End Sub

    Public Sub RefreshTabFilters_MainTab()

      Try

        With _cfg.Fields

          ' On first load every filter goes back to its default before the spawn parameters are
          ' applied.
          If Not _cfg.IsInitialised Then

            .Main_IsActiveFilter = False
            .Main_IsNotAnonymousFilter = False
            .Main_IsNotWWAgencyFilter = False
            .Main_IsWWAgencyFilter = False
            .Main_ClientTypeIDFilter = Nothing
            .Main_ParentClientTypeIDFilter = Nothing

          End If

          ' Each pair sets a flag to the spawn value when one is given and to False otherwise. For
          ' example, Main_IsActive = True gives an active-only filter, and no value gives False.
          ' The two type-ID filters change only when the spawn parameter has a value.
          If Not _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsActiveFilter = False
          If _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive.Value
          If Not _cfg.SpawnParameters.Main_IsNotAnonymous.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotAnonymousFilter = False
          If _cfg.SpawnParameters.Main_IsNotAnonymous.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotAnonymousFilter = _cfg.SpawnParameters.Main_IsNotAnonymous.Value
          If Not _cfg.SpawnParameters.Main_IsNotWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotWWAgencyFilter = False
          If _cfg.SpawnParameters.Main_IsNotWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsNotWWAgencyFilter = _cfg.SpawnParameters.Main_IsNotWWAgency.Value
          If Not _cfg.SpawnParameters.Main_IsWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsWWAgencyFilter = False
          If _cfg.SpawnParameters.Main_IsWWAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsWWAgencyFilter = _cfg.SpawnParameters.Main_IsWWAgency.Value
          If _cfg.SpawnParameters.Main_ClientTypeID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ClientTypeIDFilter = _cfg.SpawnParameters.Main_ClientTypeID
          If _cfg.SpawnParameters.Main_ParentClientTypeID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ParentClientTypeIDFilter = _cfg.SpawnParameters.Main_ParentClientTypeID

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ApplicationErrors.ScreenLoadError, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Client_WithAdd\Client_WithAdd.Selector\DataBinder.vb", "RefreshTabFilters_MainTab")
      End Try

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields

        ' Events are suppressed while the fields are assigned, so setting SearchTextBox.Value does
        ' not fire its handlers.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .ClientName = Nothing
          .SalesOrderID = Nothing
          .SearchTextBox.Value = Nothing
        End If

        ' Applied on every call after the first-load clearing, so a spawn ClientID of Nothing
        ' clears the field.
        .ClientID = _cfg.SpawnParameters.ClientID
        .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        Me.IsDirty = False

      End With

    End Sub

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
      With _cfg.Fields
        Return False
      End With
    End Function

#End Region

  End Class

End Namespace
