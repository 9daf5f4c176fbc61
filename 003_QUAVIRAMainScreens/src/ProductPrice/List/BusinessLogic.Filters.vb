Imports QUAVIRA.Common

Namespace ProductPrice.List
    ''' <summary>
    ''' Filter check-box handlers that the Controller wires, written like this screen's IsOrganicFilterCheckBox handler.
    ''' </summary>
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Runs when the agency check box toggles. It recomputes the Filter button permission,
        ''' clears any chosen product, drops the grid's cached item, hides the content panel once
        ''' the screen is initialised, then reapplies the state permissions.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

          Try

            With _cfg.Fields
              ' Filters_IsValid decides whether Filter can be pressed. An invalid combination
              ' leaves the button Disabled until a later change makes the filters valid again.
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
              End If

              ' Toggling this filter clears a chosen product: both the ProductID field and the
              ' selector's shown value are emptied, and the selector button's dependency
              ' permission goes back to Normal.
              .ProductID = Nothing
              .ProductIDFilterSelector.Value = Nothing
              .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

              ' Clearing CacheItem discards grid data that was loaded under the previous filters.
              Grid_DATA.CacheItem = Nothing

              ' The content panel is hidden and IsFilterButtonClicked is reset only after
              ' initialisation, so results shown for the old filters are hidden once the user
              ' changes them.
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If

              ' RefreshState runs last so that it sees the cleared product and the flags set
              ' above.
              RefreshState()
            End With

          Catch exdb As Structures.ScreenDataException
            ' A ScreenDataException passes on its own error type and user message. Any other
            ' exception is recorded as a generic Exception error.
            _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
          Finally
            ' Finally runs on every path, so an abort flag set by either catch, or one already
            ' set, closes the screen through ScreenCriticalError.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try

        End Sub

        ''' <summary>
        ''' Same steps as the agency handler, run for the Vindies check box. A change to one of the
        ''' four copies must be repeated in the other three.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

          Try

            With _cfg.Fields
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
              End If

              .ProductID = Nothing
              .ProductIDFilterSelector.Value = Nothing
              .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

              Grid_DATA.CacheItem = Nothing

              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If

              RefreshState()
            End With

          Catch exdb As Structures.ScreenDataException
            _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
          Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try

        End Sub

        ''' <summary>
        ''' Same steps again, for the agency-or-Vindies check box.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

          Try

            With _cfg.Fields
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
              End If

              .ProductID = Nothing
              .ProductIDFilterSelector.Value = Nothing
              .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

              Grid_DATA.CacheItem = Nothing

              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If

              RefreshState()
            End With

          Catch exdb As Structures.ScreenDataException
            _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
          Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try

        End Sub

        ''' <summary>
        ''' Same steps again, for the not-agency-and-not-Vindies check box. None of the four
        ''' handlers changes the other check boxes.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

          Try

            With _cfg.Fields
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
              End If

              .ProductID = Nothing
              .ProductIDFilterSelector.Value = Nothing
              .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

              Grid_DATA.CacheItem = Nothing

              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If

              RefreshState()
            End With

          Catch exdb As Structures.ScreenDataException
            _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
          Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try

        End Sub

    End Class
End Namespace
