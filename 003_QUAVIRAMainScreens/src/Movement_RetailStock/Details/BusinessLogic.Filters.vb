Imports CloudStreet.Reporting.Base
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.ValueObjects
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.BondedStock
Imports QUAVIRA.Main.Screens.ClientPrice
Imports QUAVIRA.Main.Screens.Product
Imports QUAVIRA.Main.Screens.ProductPrice
Imports QUAVIRA.Main.Screens.PurchaseOrderLine_Analysis
Imports QUAVIRA.Main.Screens.SalesOrderLine_Pending
Imports QUAVIRA.Main.Screens.Stock_Location
Imports QUAVIRA.Main.Screens.Stock_Manage
Imports QUAVIRA.Main.Screens.Stock_Movement
Imports QUAVIRA.Main.Screens.Stock_Total
Imports QUAVIRA.Main.Screens.Supplier
Imports CloudStreet.Reporting.Interfaces
Imports QUAVIRA.Main.Screens.Movement_RetailStock.Details
Imports QUAVIRA.Common.Reports.RetailStock_Categorised

Namespace Movement_RetailStock.Details
    ''' <summary>
    ''' Filter check-box handlers that the Controller wires, written like this screen's IsOrganicFilterCheckBox handler.
    ''' </summary>
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Any change to this filter invalidates what the screen shows. The handler re-checks the
        ''' filters, drops the chosen product and both grids' cached data, hides the content once
        ''' the screen is up, and then refreshes state.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' DataBinder's Filters_IsValid decides whether the filter button may be
                    ' pressed. An invalid set leaves it denied until another change makes the
                    ' filters valid.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    ' A product picked under the old filters may not fit the new ones, so both the
                    ' stored ProductID and the selector's shown value are cleared.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' The product selector button is re-allowed so a new product can be picked
                    ' against the changed filters.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    ' Both the plain and the categorised grid lose their cached data, so neither
                    ' can show rows loaded under the old filter set.
                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    ' While the screen is still loading, the filter-clicked flag and the content
                    ' panel are left alone.
                    If _cfg.IsInitialised Then
                        ' Clearing the flag means the user has to press the filter button again
                        ' before content is shown.
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' RefreshState runs last, so it sees the new button permission and the cleared
                    ' product.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own error details to the abort.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is reported as an unexpected critical error, with the
                ' exception attached.
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                ' MainForm is only told when a catch above set the abort flag.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This runs the same steps as the agency handler for its own check box, in the same order.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Validity is re-read on every toggle, so the button follows the latest
                    ' combination of check boxes.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    ' Both caches are dropped together, whichever grid the user is looking at.
                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        ' The content stays hidden until the filter button is pressed again.
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This handler does the same reset for the agency-or-vindies check box.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    ' Clearing ProductID before RefreshState keeps the refreshed controls from
                    ' acting on a stale product.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    ' The same initialisation guard applies, so toggles fired during loading do
                    ' not hide content.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                ' The shared Finally turns a recorded abort into MainForm's critical-error
                ' handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This handler does the same reset for the not-agency-and-not-vindies check box.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Here too, only the button's modal permission changes; the check box's own
                    ' state is left as the user set it.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    ' Clearing the caches is what makes the next filter run load fresh data
                    ' instead of reusing the old result.
                    Grid_DATA.CacheItem = Nothing
                    CategorisedGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' RefreshState applies the permissions set above to the controls.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.AbortAndCloseMessageType.UnexpectedCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    ' After the critical-error call, the handler returns without running
                    ' RefreshState again.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

    End Class
End Namespace
