Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL

Namespace Stock_Location.List
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Runs when the agency checkbox toggles. It re-checks the filters, drops any chosen
        ''' product and the cached grid data, hides results once the screen is initialised, and then
        ''' refreshes state. The three handlers below repeat exactly these steps for their own
        ''' checkboxes, so the four stay alike only if they are edited together.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    ' The filter button's modal permission follows Filters_IsValid on every
                    ' toggle: it is enabled while the current combination validates and disabled
                    ' while it does not.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' The ProductID field and the selector's shown value are cleared together, so
                    ' neither keeps a product the other has dropped. The selector button is
                    ' enabled again so a product can be chosen afresh.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    ' Clearing the grid cache item means rows loaded under the previous filters
                    ' are not reused.
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation only the steps above run. After it, the clicked flag
                    ' is reset and the content panel hidden, so results shown for the old filters
                    ' are no longer visible after the toggle.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' RefreshState comes last so that it sees the cleared product, cache and flag.
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException passes its own error type, parameter text and user message
                ' to SetAbortAndClose. Any other exception is reported with error type 19 and the
                ' exception itself.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' This runs after either catch or after normal completion, and it escalates to
                ' MainForm.ScreenCriticalError only when the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the agency handler, for the vindies checkbox.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the agency handler, for the agency-or-vindies checkbox.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the agency handler, for the not-agency-and-not-vindies checkbox.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

    End Class
End Namespace
