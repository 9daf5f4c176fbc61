Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Reports.SalesOrderLine_TradingComparison.PDF
Imports QUAVIRA.Common.Reports.SalesOrderLine_TradingComparisonExcel

Namespace SalesOrderLine_TradingComparison.List
    Partial Public Class BusinessLogic

    ''' <summary>
    ''' Handles a change of this filter checkbox: it updates the filter button, clears the product
    ''' filter, discards the grid cache item and refreshes screen state.
    ''' </summary>
    Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' Validity is judged on the filter values as they stand before the product is
                ' cleared below. When they are invalid, the filter button is hidden rather than
                ' disabled.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Both the field value and the selector's displayed value are cleared, and the
                ' selector button is re-enabled through its dependency permission, so a product
                ' picked under the old checkbox setting does not carry over.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Drops the grid's cached data reference built for the previous filter values.
                Grid_DATA.CacheItem = Nothing

                ' Before the screen is initialised, the filter-clicked flag and the content panel
                ' visibility are left as they are. Afterwards, the content panel is hidden and the
                ' filter counts as not clicked.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' RefreshState runs last so it sees the cleared product and grid cache.
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            ' Runs whether or not an exception was caught here, so an abort flag already set
            ' before this handler also triggers the critical error path.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the agency checkbox handler, for the Vindies checkbox.
    ''' </summary>
    Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps again, for the combined agency-or-Vindies checkbox.
    ''' </summary>
    Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps for the checkbox covering lines that are neither agency nor Vindies; the four
    ''' handlers must be edited together to stay consistent.
    ''' </summary>
    Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    End Class
End Namespace
