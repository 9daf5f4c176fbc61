' Handles user actions on a list screen: a filter panel (supplier, currency and order-from date),
' a grid that can open a purchase order's details, an Excel export and keyboard shortcuts. All
' handlers work through the shared configuration `_cfg`, which reaches the fields, data binder and
' screen flags. `Grid_DATA.CacheItem` is the shared data slot. Filter changes and the filter
' buttons set it to Nothing, and `RefreshState` then derives button permissions from whether it
' holds any data. Most handlers send failures to `SetAbortAndClose` and check `IsAbortAndClose` in
' `Finally` to raise the screen's critical error.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Reports.GRNIAnalysis
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Main.Screens.PurchaseOrder_GRNIAnalysis

Namespace PurchaseOrder_GRNIAnalysis.List
	Public Class BusinessLogic

#Region " Configuration "

		''' <summary>
		''' Screen configuration passed in once by the constructor. Every handler reads fields, the
		''' data binder and screen flags through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Written only by RefreshState, so it stays Nothing until RefreshState has run once.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

#End Region

#Region " Constructor "

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region " Public interface "


		''' <summary>
		''' Builds the Excel report from the selected supplier ID and currency. Unlike the other
		''' handlers, failures here only show a message and never close the screen.
		''' </summary>
		Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields

				Try
					'Gets report to export as excel
					Dim helper As New ReportHelper(New QUAVIRA.Common.Reports.GRNIAnalysis.Excel.Report(.SupplierID, .CurrencyIDFilterComboBox.SelectedValue))

					' A failed export shows the helper's message. Unexpected exceptions below are
					' logged and their message is shown.
					If Not helper.OpenAsExcel(Nothing, Nothing) Then
						MessageBoxHelper.ShowOK(helper.ErrorMessage, False)
					End If

				Catch ex As CacheItemException
					' CacheItemException is caught before the general Exception so the user sees
					' its prepared message rather than the raw exception text.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
					Return
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
					Return
				End Try

			End With
		End Sub

		''' <summary>
		''' Select Case True tests each case as a boolean and takes the first one that is true. F11
		''' and Alt+C match first and are deliberately left without any action here.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg

					Select Case True
						Case e.KeyCode = Keys.F11,
								e.Alt And e.KeyCode = Keys.C
							Exit Sub

						Case e.KeyCode = Keys.F4
							' A zero-width expanded-filter column means the panel is currently
							' collapsed, so F4 highlights the expand button, and otherwise the
							' collapse button.
							If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
								_cfg.Fields.FilterPanelExpandButton.Highlight()
							Else
								_cfg.Fields.FilterPanelCollapseButton.Highlight()
							End If
							Exit Sub

						Case e.Alt And e.KeyCode = Keys.F
							' The shortcut only acts when the button itself is enabled, so Alt+F
							' can never run a filter the user could not click.
							If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelFilterButton.Select()
								.BusinessLogic.FilterButton_Click(Nothing, Nothing)
							End If
							Exit Sub

						Case e.Alt And e.KeyCode = Keys.L
							If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelClearButton.Select()
								.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
							End If
							Exit Sub

					End Select
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, DirectCast(ex, CacheItemException).ParameterText, DirectCast(ex, CacheItemException).UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(DataErrorType.UnHandledException, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				' Finally also runs after the Exit Sub branches, so an abort flagged by either
				' Catch always reaches ScreenCriticalError.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try

		End Sub

		''' <summary>
		''' The grid is initialised lazily on the first tab click rather than when the screen is
		''' built.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			' When the tab is clicked the grid needs to be refreshed

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			' By De Morgan this reloads when the screen is not yet initialised, or the grid is
			' dirty, or Grid_DATA is not valid. An initialised screen with a clean grid and valid
			' data skips the reload.
			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_Grid()
				' After a reload the grid is enabled through its dependency permission.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If

		End Sub

#Region " Grid events "

		''' <summary>
		''' Only the edit-purchase-order button name is handled, and any other button name falls
		''' through and does nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "GRID_EDITPURCHASEORDERBUTTON"
						' Rows without a purchase order ID, such as rows with no linked order, are
						' ignored.
						If row.Value(Fields.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub

						App.MainForm.OpenScreen(GetType(Screens.PurchaseOrder.Details.Configuration), New Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = DirectCast(row.Value(Fields.Grid_Columns.PurchaseOrderID), Integer?)}, False)
				End Select
			End With
		End Sub

		''' <summary>
		''' A double-click acts as the edit button when that button is Enabled. It also acts when
		''' the button is Modal but is neither a data action nor modal in its own permissions.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields
				'PERMISSION IMPACT
				If Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
					(Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso
					 Not (Fields.Grid_Columns.EditPurchaseOrderButton.IsDataAction OrElse Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.IsModal)) Then
					Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERBUTTON", row)
				End If

			End With
		End Sub

#End Region

#Region " Search panel events "

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Dropping the cached data makes the following refresh fetch rows with the current
				' filters.
				Grid_DATA.CacheItem = Nothing
				' Marks an explicit filter run, and every filter edit sets this back to False.
				_cfg.IsFilterButtonClicked = True

				_cfg.Refresh()

			End With
		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields


				Grid_DATA.CacheItem = Nothing

				' Fresh spawn parameters discard any values the screen was opened with, so they
				' cannot reapply after the reset.
				_cfg.SpawnParameters = New SpawnParameters()

				.SupplierID = Nothing
				.SupplierIDFilterSelector.Value = Nothing
				.CurrencyIDFilterComboBox.SelectedValue = Nothing
				' The date resets to a date field on the first config row. If no row comes back,
				' the ?. operator yields Nothing and the date is cleared.
				.OrderFromDateFilterDatePicker.Value = GeneralHelpers.SafeRows(RENNONOR.DataLayer.Config.Get(Nothing).Data, 0)?.Field(Of DateTime?)(QUAVIRA.Common.DAL.Silos.Config.Fields.SAGEFROMDATE)

				' A cleared panel counts as not filtered, unlike FilterButton_Click.
				_cfg.IsFilterButtonClicked = False

				_cfg.Refresh()

			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			' Focus moves on from the first control of the content panel. This expects that panel
			' to be a TableLayoutPanel holding at least one control.
			_cfg.SelectNextControl(DirectCast(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), Control), True)

		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			' After expanding, focus goes to the first filter so the user can type straight away.
			_cfg.SelectFirstFilter()
		End Sub

#Region " Filters "

		Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' The dialog opens with no preselected supplier. Cancel leaves the current
				' supplier filter untouched.
				Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Supplier.Selector.Configuration), New Screens.Supplier.Selector.SpawnParameters() With {.SupplierID = Nothing})
				If result.Result <> DialogResult.Cancel Then
					' The ID is kept in Fields for querying, while the selector only displays the
					' supplier name.
					.SupplierID = DirectCast(result.Fields, Screens.Supplier.Selector.Fields).SupplierID
					.SupplierIDFilterSelector.Value = DirectCast(result.Fields, Screens.Supplier.Selector.Fields).SupplierName
				End If
			End With

		End Sub

		''' <summary>
		''' The three filter-change handlers share one sequence: enable the filter button only if
		''' the filters validate, drop cached data, and hide results once the screen is initialised
		''' so old rows never sit under new filters. They then recompute permissions. During initial
		''' load the content panel visibility is left alone.
		''' </summary>
		Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(DataErrorType.UnHandledException, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try

		End Sub

		Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Same sequence as the supplier handler, so the export is disabled until the
					' filter is run again.
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(DataErrorType.UnHandledException, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try
		End Sub

		''' <summary>ValueChanged event for OrderFromDateFilterDatePicker</summary>
		Public Sub OrderFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
			' Same sequence as the supplier handler.
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(DataErrorType.UnHandledException, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try
		End Sub

		''' <summary>Leave event for OrderFromDateFilterDatePicker</summary>
		Public Sub OrderFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				' A typed date outside the picker's range is reported and cleared. For example,
				' with MinValue 01/01/2020, entering 31/12/2019 shows the first message and sets
				' Value to Nothing. The second check then sees Nothing, so only one message
				' appears.
				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'Order Date From' cannot be before {.OrderFromDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
					.OrderFromDateFilterDatePicker.Value = Nothing
				End If
				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'Order Date From' cannot be after {.OrderFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
					.OrderFromDateFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

#End Region

#End Region

#End Region

#Region " State "

		Protected Function GetState() As State

			With _cfg.Fields
				' HasNoGridData is true when there is no cached item at all or when its data is
				' empty.
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields

					_currentState = GetState()

					'PERMISSION IMPACT
					.GridTab.ControlPermissions.ResetState()
					.ExportReportButton.ControlPermissions.ResetState()

					If _currentState.HasNoGridData Then
						.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If

					.ExportReportButton.ControlPermissions.ApplyPermissionType()
					' The grid tab gets no state rule, so resetting and reapplying it only clears
					' any earlier state restriction.
					.GridTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, DirectCast(ex, CacheItemException).ParameterText, DirectCast(ex, CacheItemException).UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(DataErrorType.UnHandledException, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try

		End Sub


#End Region

	End Class
End Namespace
