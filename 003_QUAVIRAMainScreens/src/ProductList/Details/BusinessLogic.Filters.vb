Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Layout.Panels.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Reports.Product
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Controls
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View

Namespace ProductList.Details
    ''' <summary>
    ''' Filter check-box handlers that the Controller wires, written like this screen's IsActiveFilterCheckBox handler.
    ''' </summary>
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Reacts to a toggle of any of sixteen filter check boxes on the product list in the same
        ''' way. It re-evaluates the whole filter set through _cfg.DataBinder.Filters_IsValid and
        ''' makes the filter button usable or read-only, then empties the cached data of both the
        ''' product grid and the label grid. Once the screen is initialised, it also clears
        ''' IsFilterButtonClicked and hides the content panel, and it calls RefreshState last. All
        ''' handlers share their state through _cfg, the screen's Configuration, whose Refresh later
        ''' reads that flag to decide whether results are shown again. Errors never leave a handler:
        ''' they are recorded with _cfg.SetAbortAndClose and, in Finally, passed to
        ''' MainForm.ScreenCriticalError.
        ''' </summary>
        Sub IsUserProductFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' Neither sender, e nor the box's checked state is read, so checking and unchecking the
        ''' box run exactly the same steps; the new value only counts through whatever
        ''' Filters_IsValid and the later refresh take from the filter fields.
        ''' </summary>
        Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                ' ReadOnly keeps the filter button in view while it cannot be pressed, unlike
                ' SetContentPanelVisibility, which sets the collapse button to Hidden.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              ' Both caches are emptied whichever tab is selected, because the filter change
              ' applies to the rows of both tabs; Configuration.ShowScreen empties the same two
              ' items when the screen is first shown.
              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              ' IsInitialised stays False from Configuration.Initialise until the last step of
              ' ShowScreen, so a toggle raised while the screen is loading skips the two steps
              ' below and leaves showing or hiding the content to ShowScreen's own Refresh.
              If _cfg.IsInitialised Then
                ' Configuration.Refresh copies this flag into IsContentShowing only when content
                ' is not already showing; with it False, hidden content stays hidden on refresh
                ' unless the spawn parameters carry a visible filter value, which sets the flag
                ' back to True.
                _cfg.IsFilterButtonClicked = False
                ' Also sets the collapse button to Hidden; if the content panel cannot be found,
                ' neither changes. MyBase.IsContentShowing is not touched, so a later
                ' Configuration.Refresh with valid filters and IsContentShowing still True makes
                ' the panel visible again.
                _cfg.SetContentPanelVisibility(False)
              End If
              ' Runs on both branches of the IsInitialised check and only after the button
              ' permission and both caches have been set.
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' The body matches every other handler in this file line for line; a change to the
        ''' sequence has to be repeated in all sixteen to keep the filter boxes behaving alike.
        ''' </summary>
        Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              ' In Configuration.Refresh the grids are reloaded only for the selected tab and only
              ' while content is showing, through RefreshGrids_GridTab or
              ' RefreshGrids_Product_LabelTab.
              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            ' A ScreenDataException passes on its own error type, message, parameter text and user
            ' message; the third argument stays empty, the slot the general catch below uses for
            ' the exception object.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            ' Any other exception is recorded as ProcErrorType.GenericException with the message
            ' slot left empty and the exception passed instead; Configuration uses
            ' ScreenDataException.ErrorTypes.Exception for the same case.
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            ' Runs after either catch, so an abort recorded there reaches
            ' MainForm.ScreenCriticalError; nothing in this handler clears IsAbortAndClose, so a
            ' flag already set on _cfg before the toggle also leads to that call.
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' Worked case: results are showing, all filters are valid and the user ticks this box; the
        ''' filter button becomes Access, both caches become Nothing, IsFilterButtonClicked becomes
        ''' False and the content panel is hidden.
        ''' </summary>
        Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' Worked case: ticking this box makes Filters_IsValid False, so the filter button turns
        ''' ReadOnly, and the next Configuration.Refresh sets IsContentShowing to False and selects
        ''' the default tab without loading either grid.
        ''' </summary>
        Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            ' The With block only scopes the FilterPanelFilterButton lines; Grid_DATA,
            ' Product_LabelGrid_DATA and the _cfg calls are written without a leading dot, and
            ' RefreshState is the BusinessLogic member that Configuration.Refresh also calls.
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            ' ScreenDataException must stay above the general Exception clause: a general clause
            ' placed first would catch every error and drop the error type, parameter text and
            ' user message.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' No other check box is changed here, so this box can be ticked together with the
        ''' IsAgency, IsVindies and IsNotAgencyAndNotVindies boxes; whether such a mix is accepted
        ''' shows only through Filters_IsValid and the filter button's permission.
        ''' </summary>
        Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' The handler always returns normally: a failure is handed to MainForm.ScreenCriticalError
        ''' in Finally rather than rethrown, so the control that raised ToggleStateChanged never
        ''' receives the exception.
        ''' </summary>
        Sub IsPendingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' The Object and EventArgs parameters give every handler here the same signature, which
        ''' lets one body serve every filter box whatever control raises the event.
        ''' </summary>
        Sub IsWebAlwaysFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsWebIfStockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        ''' <summary>
        ''' The order is fixed: the button permission first, then the caches, then the click flag
        ''' and panel, and RefreshState last, so RefreshState runs after all of them have been set.
        ''' </summary>
        Sub IsWebBondedFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

        Sub IsWebDutyPaidFilterCheckBox_ToggleStateChanged(ByVal sender As Object, e As EventArgs)
          Try
            With _cfg.Fields


              'enable or disable the filter button
              If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
              Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
              End If


              Grid_DATA.CacheItem = Nothing
              Product_LabelGrid_DATA.CacheItem = Nothing
              If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
              End If
              ' RefreshState is also the state step near the end of Configuration.Refresh; a
              ' toggle therefore does not call RefreshGrids or collapse or expand the filter
              ' panel.
              RefreshState()


            End With

          Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
          Catch ex As Exception
            _cfg.SetAbortAndClose(ProcErrorType.GenericException, , ex)
          Finally
            If _cfg.IsAbortAndClose Then
              MainForm.ScreenCriticalError(_cfg)
            End If
          End Try
        End Sub

    End Class
End Namespace
