' Runs the client receipt balance list screen: its filter panel, its results grid, Excel export
' and a balance recalculation. Every handler reaches the screen through the shared configuration
' object, which exposes the fields, the data binder, the screen flags and the refresh call. Any
' change to a filter value clears the cached grid data in Grid_DATA, hides the content panel once
' the screen is initialised, and recomputes the screen state. Pressing Filter checks the date
' range, clears the cache, marks the filters as applied and refreshes. The state object built from
' the cache then decides whether export is allowed.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Tabs
Imports CloudStreet.WinForms.Controls.Menus
Imports QUAVIRA.Common.Reports

Namespace ClientReceipt_Balance.List

''' <summary>
''' Holds no data of its own apart from the configuration and the last computed State. Every other
''' value is read from the screen's fields or from the shared Grid_DATA cache at the moment it is
''' needed.
''' </summary>
Public Class BusinessLogic


#Region "Variables"

	''' <summary>
	''' The screen configuration passed in by the constructor and never replaced. It is the only
	''' route to the controls, the data binder, the screen flags and the abort-and-close handling.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region

#Region "State"

	''' <summary>
	''' Holds the State last built by RefreshState. It is Nothing until RefreshState runs for the
	''' first time.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property

#End Region

#Region "Constructor"

	''' <summary>
	''' Only stores the configuration. CurrentState stays Nothing until a filter change or another
	''' caller runs RefreshState.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#End Region

#Region "Things I Do"
	''' <summary>
	''' Calls CalcBalance through the configuration's BusinessLogic rather than directly. The
	''' returned success flag is not used here, because CalcBalance already shows any failure and
	''' refreshes the screen itself.
	''' </summary>
	Sub CalcBalanceButton_Click(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
			_cfg.BusinessLogic.CalcBalance()
		End With
	End Sub

	Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
			Try
				' Builds the Excel report from the values now in the filter controls, not from the
				' filters last applied with the Filter button, so unapplied edits are included.
				' The eleven arguments are positional and must stay in this order. The three
				' checkbox states are read through IsChecked.Value.
				Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.ClientReceipt_Balance.Excel.Report(.IsNotReconciledFilter, .DBSearchTextFilterTextBox.Value, .ClientTypeIDFilterComboBox.SelectedValue, .AccountManagerUIDFilterComboBox.SelectedValue, .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue, .LastUnallocatedInvoiceDateFromFilterDatePicker.Value, .LastUnallocatedInvoiceDateToFilterDatePicker.Value, .LastSaleLocationIDFilterComboBox.SelectedValue, .IsWWAgencyFilterCheckBox.IsChecked.Value, .IsNotWWAgencyFilterCheckBox.IsChecked.Value, .IsActiveFilterCheckBox.IsChecked.Value))
				'Prompt the user to select a filename and save the report to that location (filename can be null for default to be used)
				If Not reportHelper.OpenAsExcel() Then
					' A false result from OpenAsExcel is a handled failure with no exception. The
					' helper's own ErrorMessage is shown, and nothing is logged.
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
				End If
			Catch ex As QUAVIRA.Common.Structures.CacheItemException
				' A cache-item failure is logged, and then its user-facing message is shown
				' instead of the raw exception text.
				MainForm.LogCustomMethodException(ex)
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Return
			Catch ex As Exception
				' Any other failure is logged and shown with a fixed prefix plus the exception
				' message. No retry is attempted.
				MainForm.LogCustomMethodException(ex)
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
				Return
			End Try
		End With
	End Sub


	''' <summary>
	''' Handles the screen's keyboard shortcuts; each recognised key returns at once so no later
	''' check runs. F11 and Alt+C are swallowed here with no action. F4 toggles the filter panel.
	''' Alt+F and Alt+L run Filter and Clear, but only when those buttons are allowed.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		Try
			With _cfg
				'default screen shortcuts
				If e.KeyCode = Keys.F11 Then Return
				'process alt shortcuts (change the enter text to whatever the tab should be if clicked)
				If e.Alt And e.KeyCode = Keys.C Then Return
				'Collapse Filter Panel
				If e.KeyCode = Keys.F4 Then
					' The expanded filter panel's column width tells whether the panel is
					' collapsed: a width of exactly 0 means collapsed. The matching Expand or
					' Collapse button is then highlighted.
					If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
						'filter is currently collapsed. Expand.
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						'filter is not collapsed. Collapse.
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Return
				End If
				'Filter Button
				If e.Alt And e.KeyCode = Keys.F Then
					'This action sets the selected control to the filter button
					'Set focus to the close button to fire any change events on the action's control
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow Then
						' The click handlers are called with Nothing for sender and event
						' arguments. FilterButton_Click and ClearFilterButton_Click never read
						' either one.
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Return
				End If
				'Clear Filter Button
				If e.Alt And e.KeyCode = Keys.L Then
					'This action sets the selected control to the filter button
					'Set focus to the close button to fire any change events on the action's control
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow Then
						.Fields.FilterPanelClearButton.Select()
						' Runs only when the Clear button's current permission is Allow, so a
						' disabled or read-only Clear button also blocks the shortcut.
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Return
				End If
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			' A ScreenDataException passes its own error type, parameter text and user message to
			' SetAbortAndClose. Any other exception is recorded as a ScreenError.
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			' Tests the configuration's abort flag rather than whether this call threw. A flag
			' already set by an earlier failure also brings up the critical-error handling here.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

#Region "Things That Happen To Me"

#Region "Things That Happen To My Grid Tab"

	''' <summary>
	''' Initialises the grid on first use, then reloads it unless three things all hold: the screen
	''' is initialised, the grid is not dirty and Grid_DATA is valid. For example, initialised,
	''' clean and valid means no reload. Initialised and clean but with Grid_DATA invalid makes the
	''' condition true and reloads.
	''' </summary>
	Public Sub RefreshGrids_GridTab(sender As System.Object, e As EventArgs)
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		'This condition basically says If this grid is already initialised AND we don't need to refresh it then...
		'so it's the OTHER way round that we will refresh it
		If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
			'This method updates all grids on the screen
			_cfg.DataBinder.Refresh_Grid()

			'This stops the screen being set to dirty as a result of the grid state changing (which it would normally do)
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
		End If
	End Sub

	''' <summary>
	''' Dispatches a grid button by its name. Both known buttons open a details screen for the row's
	''' ClientID. A row without a ClientID, or any other button name, does nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITCLIENTBUTTON"
					'Edit button
					If row(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub
					Dim params As New QUAVIRA.Main.Screens.Client.Details.SpawnParameters
					' The row's ClientID is the only value handed to the client details screen.
					params.ClientID = row(Fields.Grid_Columns.ClientID)
					App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Client.Details.Configuration), params, False)
				Case "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON"
					'Edit button
					If row(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub
					Dim params As New QUAVIRA.Main.Screens.ClientReceipt_Balance.Details.SpawnParameters
					params.ClientID = row(Fields.Grid_Columns.ClientID)
					App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ClientReceipt_Balance.Details.Configuration), params, False)
			End Select
		End With
	End Sub

	'Grid row has been double clicked on so "click the edit button"
	Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)
		With _cfg.Fields
			' A double-click acts as the edit-balance button when that button is allowed. It also
			' works when the button is read-only but is neither a data action nor modal, so
			' read-only users can still open the details view.
			If Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow OrElse (Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly] AndAlso Not Fields.Grid_Columns.EditClientReceipt_BalanceButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON", row)
			End If
		End With
	End Sub

#End Region

#Region "Things That Happen To My Filter Panel"
	''' <summary>
	''' Rejects a From date that is after the To date. The check runs only when both pickers hold a
	''' value, so one empty date always passes, and equal dates pass too. A From a day later than To
	''' shows the message and returns before anything is refreshed.
	''' </summary>
	Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim validationMessages As New List(Of String)

			Dim lastUnallocatedInvoiceDateFrom As Date? = .LastUnallocatedInvoiceDateFromFilterDatePicker.Value
			Dim lastUnallocatedInvoiceDateTo As Date? = .LastUnallocatedInvoiceDateToFilterDatePicker.Value
			If lastUnallocatedInvoiceDateFrom.HasValue And lastUnallocatedInvoiceDateTo.HasValue Then
				If lastUnallocatedInvoiceDateFrom.Value > lastUnallocatedInvoiceDateTo.Value Then
					validationMessages.Add("'Last Unallocated Invoice Date From' cannot be after 'Last Unallocated Invoice Date To'")
				End If
			End If

			' All validation messages are joined on new lines into one dialog. Any message at all
			' stops the filter from being applied.
			If validationMessages.Count > 0 Then
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages))
				Return
			End If

			' The cached grid data is discarded before Refresh. IsFilterButtonClicked records that
			' the filters were applied explicitly rather than changed.
			Grid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' Restores the default filters. Not-reconciled, not-WW-agency and active are turned on,
	''' WW-agency is turned off, and the other filters are emptied. Replacing SpawnParameters drops
	''' any values the screen was opened with. The applied flag is reset before the refresh.
	''' </summary>
	Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
			Grid_DATA.CacheItem = Nothing
			_cfg.SpawnParameters = New SpawnParameters
			.IsNotReconciledFilter = True
			.DBSearchTextFilterTextBox.Value = Nothing
			.ClientTypeIDFilterComboBox.SelectedValue = Nothing
			.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
			.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
			.LastUnallocatedInvoiceDateFromFilterDatePicker.Value = Nothing
			.LastUnallocatedInvoiceDateToFilterDatePicker.Value = Nothing
			.LastSaleLocationIDFilterComboBox.SelectedValue = Nothing
			.IsWWAgencyFilterCheckBox.IsChecked = False
			.IsNotWWAgencyFilterCheckBox.IsChecked = True
			.IsActiveFilterCheckBox.IsChecked = True
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' After collapsing, focus moves to the first control in the content panel. This needs that
	''' panel to hold at least one control, or Item(0) throws.
	''' </summary>
	Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

		'Set focus
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls.Item(0), True)
	End Sub

	''' <summary>
	''' After expanding, focus goes to the first filter control so the user can type straight away.
	''' </summary>
	Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

		'Set focus
		_cfg.SelectFirstFilter()
	End Sub

	''' <summary>
	''' Default event handler for filter 'DBSearchTextFilter' which is called when the filter value has changed
	''' </summary>
	Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
		Try
			With _cfg.Fields
				' The Filter button's modal permission follows the data binder's overall filter
				' validity. Any invalid filter disables Filter until the values are valid again.
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				' Drops the cached results for the old filter values. Once the screen is
				' initialised, it also hides the content panel and clears the applied flag, so
				' stale rows are not shown against changed filters. During initial setup,
				' IsInitialised is false and the content is left alone.
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				' The cache is now Nothing, so RefreshState always finds no grid data and disables
				' export until results are loaded again.
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Default event handler for filter 'ClientTypeIDFilter' which is called when the filter value has changed
	''' </summary>
	Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler above.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Default event handler for filter 'AccountManagerUIDFilter' which is called when the filter value has changed
	''' </summary>
	Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Default event handler for filter 'FilterDirectDebitScheduleTypeID' which is called when the filter value has changed
	''' </summary>
	Public Sub FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Default event handler for filter 'LastUnallocatedInvoiceDateFrom' which is called when the filter value has changed
	''' </summary>
	Public Sub LastUnallocatedInvoiceDateFromFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler. The From-after-To check itself is done only in FilterButton_Click.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Default event handler for filter 'LastUnallocatedInvoiceDateTo' which is called when the filter value has changed
	''' </summary>
	Public Sub LastUnallocatedInvoiceDateToFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Default event handler for filter 'LastSaleLocationID' which is called when the filter value has changed
	''' </summary>
	Public Sub LastSaleLocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Default event handler for filter 'IsActive' which is called when the filter value has changed
	''' </summary>
	Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
		' Follows the same validity, cache-clearing and state-refresh steps as the search text
		' handler.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					'Allow if valid
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub


	''' <summary>
	''' Checks the From date against the picker's own MinValue and MaxValue when focus leaves it. An
	''' out-of-range value is reported with the limit in dd/MM/yyyy form and then cleared. After the
	''' first check clears the value, the second check sees Nothing, so at most one message appears.
	''' </summary>
	Public Sub LastUnallocatedInvoiceDateFromFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
			If .LastUnallocatedInvoiceDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedInvoiceDateFromFilterDatePicker.Value < .LastUnallocatedInvoiceDateFromFilterDatePicker.MinValue Then
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Unallocated Invoice Date From' cannot be before {0:dd/MM/yyyy}", .LastUnallocatedInvoiceDateFromFilterDatePicker.MinValue))
				.LastUnallocatedInvoiceDateFromFilterDatePicker.Value = Nothing
			End If
			If .LastUnallocatedInvoiceDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedInvoiceDateFromFilterDatePicker.Value > .LastUnallocatedInvoiceDateFromFilterDatePicker.MaxValue Then
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Unallocated Invoice Date From' cannot be after {0:dd/MM/yyyy}", .LastUnallocatedInvoiceDateFromFilterDatePicker.MaxValue))
				.LastUnallocatedInvoiceDateFromFilterDatePicker.Value = Nothing
			End If
		End With
	End Sub

	''' <summary>
	''' Applies the same range check to the To picker. A value one day past MaxValue shows the
	''' "cannot be after" message and leaves the picker empty.
	''' </summary>
	Public Sub LastUnallocatedInvoiceDateToFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
			If .LastUnallocatedInvoiceDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedInvoiceDateToFilterDatePicker.Value < .LastUnallocatedInvoiceDateToFilterDatePicker.MinValue Then
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Unallocated Invoice Date To' cannot be before {0:dd/MM/yyyy}", .LastUnallocatedInvoiceDateToFilterDatePicker.MinValue))
				.LastUnallocatedInvoiceDateToFilterDatePicker.Value = Nothing
			End If
			If .LastUnallocatedInvoiceDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedInvoiceDateToFilterDatePicker.Value > .LastUnallocatedInvoiceDateToFilterDatePicker.MaxValue Then
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Unallocated Invoice Date To' cannot be after {0:dd/MM/yyyy}", .LastUnallocatedInvoiceDateToFilterDatePicker.MaxValue))
				.LastUnallocatedInvoiceDateToFilterDatePicker.Value = Nothing
			End If
		End With
	End Sub

#End Region

#End Region

#Region "Things I Know"

	''' <summary>
	''' The Boolean given to State is true when there is no cache item, or when
	''' GeneralHelpers.IsEmpty reports its Data as empty. OrElse keeps Data from being read when
	''' CacheItem is Nothing.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields

			Return New State(Grid_DATA.CacheItem Is Nothing OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

		End With
	End Function

	''' <summary>
	''' Updates the screen state object with the new value of the state and refreshes the screen visually
	''' </summary>
	Sub RefreshState()
		' Rebuilds the state and reapplies permissions for the grid tab and the export button.
		' Resetting each permission first means a Disable set by an earlier call does not carry
		' over once data is present again. Failures follow the same abort-and-close path as the
		' key handler.
		Try
			With _cfg.Fields

				_currentState = GetState()

				.GridTab.ControlPermissions.ResetState()
				.ExportReportButton.ControlPermissions.ResetState()

				'No data no export
				If _currentState.HasNoGridData Then
					' Export is disabled whenever GetState found no cached rows, including right
					' after any filter change.
					.ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
				End If

				.ExportReportButton.ControlPermissions.ApplyPermissionType()

				.GridTab.ControlPermissions.ApplyPermissionType()

			End With

		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(Structures.RENNONOR_LogErrorType.ScreenError, exception:=ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Runs the balance calculation procedure with no parameters and reports whether it succeeded.
	''' On failure, only non-validation errors are logged, but the user message is always shown. The
	''' screen is refreshed in both cases.
	''' </summary>
	Friend Function CalcBalance() As Boolean
		With _cfg.Fields
			Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

			Dim success As Boolean = True

			procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute

			If procResult.Success = False Then
				success = False
				If procResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(procResult)
				End If
				MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
			End If

			' Refreshes even after a failure, so the screen always reloads after the procedure
			' call.
			_cfg.Refresh()

			Return success
		End With
	End Function

#End Region

End Class
End Namespace
