Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine_SalesAnalysis.Details
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Reacts to a filter toggle in four steps. It recomputes whether the Filter button is
        ''' enabled, drops the cached data of both grids, hides the results once the screen is
        ''' initialised, and then calls RefreshState. The sender and e arguments are never read.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' The With block only supplies .FilterPanelFilterButton. Grid_DATA and
                ' SalesAnalysis_EmailAddressGrid_DATA are not members of Fields.
                With _cfg.Fields
                    ' The button's permission follows the DataBinder's current validity check. A
                    ' toggle that makes the filters invalid disables the button, and one that
                    ' makes them valid enables it.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Both caches are cleared together, so neither the main grid nor the
                    ' email-address grid keeps data loaded under the previous filter values.
                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    ' While IsInitialised is False, as during setup, toggles leave the clicked
                    ' flag and the content panel alone. After setup, any toggle marks the filters
                    ' as not yet applied by the Filter button and hides the results.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Runs last, so it sees the updated button permission, the cleared caches and
                    ' the new content visibility.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its error type, message, parameter text and user
                ' message through. Nothing fills the exception argument.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as ErrorTypes.Exception, with the exception
                ' object itself passed along.
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' This runs whether or not an exception occurred, but it reports a critical error
                ' only when the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs exactly the same steps as IsAgencyFilterCheckBox_ToggleStateChanged. The only
        ''' difference is the method name.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same body as the agency handler. Any change to the refresh steps has to be copied into
        ''' all six handlers in this file.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Identical to the other handlers here. Since sender is ignored, the handler cannot tell
        ''' which check box raised the event.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same validation, cache clearing and visibility steps as the handlers above, followed by
        ''' RefreshState.
        ''' </summary>
        Public Sub IsDeliveryFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Also identical to the others. Its catch blocks route failures through SetAbortAndClose
        ''' in the same way.
        ''' </summary>
        Public Sub IsNotDeliveryFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    SalesAnalysis_EmailAddressGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

    End Class
End Namespace
