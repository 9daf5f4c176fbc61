Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.Structures

Namespace Product_Flag.List
    ''' <summary>
    ''' Filter check-box handlers that the Controller wires, written like this screen's IsOrganicFilterCheckBox handler.
    ''' </summary>
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' The sender and event args are not used. The result depends only on
        ''' DataBinder.Filters_IsValid and the IsInitialised flag, which is why every filter check
        ''' box below shares this same body.
        ''' </summary>
        Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				' The filter button's modal permission follows Filters_IsValid on every
        				' toggle: Enabled when it returns True, Disabled otherwise.
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			' The cached grid data was dropped just above, whatever the screen's state.
        			' While IsInitialised is False, the filter-clicked flag and the content panel
        			' are left as they are.
        			If _cfg.IsInitialised Then
        				' Reset together with the cache clear and the hidden content, so that
        				' after a toggle the flag is False, the cache is empty and the content
        				' panel is hidden.
        				_cfg.IsFilterButtonClicked	= False
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		' A ScreenDataException passes its error type, message, parameter text and user
        		' message through unchanged.
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		' Any other exception is recorded as ErrorType.ExceptionCaught, with the message
        		' argument left out.
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		' This handler never clears the abort flag, so a flag already set before the
        		' toggle also leads to ScreenCriticalError here.
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' The steps are the same as in the IsAgency handler: the button permission comes from
        ''' Filters_IsValid, the cache is cleared, and the content is hidden only after
        ''' initialisation.
        ''' </summary>
        Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			' When IsInitialised is False, only the cache clear and the button permission
        			' take effect.
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' Same body again: toggling this box re-evaluates Filters_IsValid, which governs the
        ''' filter button, and drops the grid cache.
        ''' </summary>
        Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				' Hiding the content panel here means the grid stays hidden after the
        				' toggle.
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' Built like the handlers above; a failure in Filters_IsValid or in
        ''' SetContentPanelVisibility lands in one of the two catches.
        ''' </summary>
        Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				' The content panel is hidden only once IsInitialised is True.
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' This follows the shared pattern: the button permission is set first, then the cache is
        ''' cleared, then the screen state is reset after initialisation.
        ''' </summary>
        Public Sub IsPendingFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			' The cache clear just above runs before this check, so it happens even while
        			' IsInitialised is False.
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' The same pattern applies: Filters_IsValid decides whether the filter button is Enabled
        ''' or Disabled after each toggle.
        ''' </summary>
        Public Sub IsWebAlwaysFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				' After this the content stays hidden, because no code in this handler
        				' makes it visible again.
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' The same steps run as in the other filter check box handlers; only the wired control
        ''' differs.
        ''' </summary>
        Public Sub IsWebIfStockFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				' The content panel is hidden after initialisation, matching the cleared
        				' cache and the reset filter-clicked flag.
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' This handler has the shared body. Both catch paths set the abort flag, and the Finally
        ''' then calls ScreenCriticalError.
        ''' </summary>
        Public Sub IsWebBondedFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				' The content panel is hidden only when IsInitialised is True.
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

        ''' <summary>
        ''' This is the last of the identical filter check box handlers: it re-evaluates
        ''' Filters_IsValid for the button, clears the cache and hides the content after
        ''' initialisation.
        ''' </summary>
        Public Sub IsWebDutyPaidFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        	Try
        		With _cfg.Fields
        			'perform data validation here
        			If _cfg.DataBinder.Filters_IsValid		Then
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        			Else
        				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        			End If

        			'clear grid if in try mode
        			Grid_DATA.CacheItem = Nothing
        			If _cfg.IsInitialised Then
        				_cfg.IsFilterButtonClicked	= False
        				_cfg.SetContentPanelVisibility(False)
        			End If

        		End With
        	Catch ex As ScreenDataException
        		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        	Catch ex As Exception
        		' Exceptions other than ScreenDataException are reported as
        		' ErrorType.ExceptionCaught, which passes the exception itself but no message.
        		_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
        	Finally
        		' The abort flag is checked on every exit path, so a caught failure always reaches
        		' ScreenCriticalError.
        		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        	End Try
        End Sub

    End Class
End Namespace
