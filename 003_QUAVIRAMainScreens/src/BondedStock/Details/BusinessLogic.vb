' Handles the bonded stock movement history screen's user actions: keyboard shortcuts, grid
' buttons and double-clicks, the filter panel buttons and the location filter. Each handler works
' through the shared Configuration, reading controls from its Fields and asking it to Refresh, so
' the decisions about what to reload are made there. Handlers clear Grid_DATA.CacheItem to mark
' grid data stale before Refresh, and set IsFilterButtonClicked to record whether results should
' be shown once the filters are valid.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.PurchaseOrder.Details
Imports QUAVIRA.Main.Screens.SalesOrder.Details
Imports QUAVIRA.Main.Screens.BondedPickList.Details

Namespace BondedStock.Details
Public Class BusinessLogic
#Region "Constructors"

	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#End Region

#Region "Public Methods"

	''' <summary>
	''' Handles screen shortcuts. Each recognised key exits after acting, so later checks never see
	''' it, and any other key falls through with no effect.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try
			With _cfg
				' Ignore these
				If (e.KeyCode = Keys.F11) Then Exit Sub
				If (e.Alt And e.KeyCode = Keys.C) Then Exit Sub

				If (e.KeyCode = Keys.F4) Then
					' A zero-width expanded filter column means the panel is collapsed, so F4
					' highlights whichever button would switch it to the other state.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						.Fields.FilterPanelExpandButton.Highlight()
					Else
						.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Exit Sub
				End If

				If (e.Alt And e.KeyCode = Keys.F) Then
					' Alt+F and Alt+L act only when the button has Full permission, matching what
					' a click could do. The key is consumed either way.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				If (e.Alt And e.KeyCode = Keys.L) Then
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If
			End With
		Catch sde As ScreenDataException
			' A ScreenDataException carries its own error type and user message. Any other
			' exception is recorded as an unknown fatal error.
			_cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.FatalErrorType.Unknown, Nothing, ex)
		Finally
			' This check sits in Finally so that an abort recorded by either catch is reported
			' through the critical error path.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

#Region "Grid Events"
	''' <summary>
	''' Initialises the grid on first use. It then reloads the grid when the screen is not yet
	''' initialised, the grid is dirty, or the cached grid data is invalid; otherwise the existing
	''' rows stay.
	''' </summary>
	Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
		If Not _cfg.Fields.Grid.IsInitialised Then
			_cfg.Fields.Grid.Initialise()
		End If
		If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse
			Not Grid_DATA.IsValid Then
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
		End If
	End Sub
	''' <summary>
	''' Opens the screen or editor that matches the grid button, passing the relevant ID read from
	''' the clicked row.
	''' </summary>
	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case GRID_EDITPURCHASEORDERBUTTON
					' Every case returns without action when the row has no purchase order line
					' ID, whichever ID it passes on afterwards.
					If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

					App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderID), Integer?)}, False)
				Case GRID_EDITPURCHASEORDERLINEBUTTON
					If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

					Dim result = App.MainForm.OpenDialog(GetType(PurchaseOrderLine.Editor.Configuration),
													   New PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderLineID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderLineID), Integer?)})
					' The screen reloads unless the editor was cancelled. A row version validation
					' result forces a reload even after Cancel.
					If Not result.Result = DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
				Case GRID_EDITSALESORDERBUTTON
					If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

					App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration),
										  New SalesOrder.Details.SpawnParameters With {.SalesOrderID = CType(row.Value(Fields.Grid_Columns.SalesOrderID), Integer?)}, False)
				Case GRID_EDITSALESORDERLINE_BONDEDBUTTON
					If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

					Dim result = App.MainForm.OpenDialog(GetType(SalesOrderLine_Bonded.Editor.Configuration),
														   New SalesOrderLine_Bonded.Editor.SpawnParameters With {.SalesOrderLineID = CType(row.Value(Fields.Grid_Columns.SalesOrderLineID), Integer?)})
					If Not result.Result = DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
				Case GRID_EDITBONDEDPICKLISTBUTTON
					If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

					App.MainForm.OpenScreen(GetType(BondedPickList.Details.Configuration),
										   New BondedPickList.Details.SpawnParameters With {.BondedPickListID = CType(row.Value(Fields.Grid_Columns.BondedPickListID), Integer?)}, False)
			End Select
		End With
	End Sub
	''' <summary>
	''' A double-click opens the row's bonded pick list when the row has one and the pick list menu
	''' item is usable. Usable means Full permission, or View permission on an item that is neither
	''' a data action nor modal.
	''' </summary>
	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
		With _cfg.Fields
			If CType(.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(DropdownItem.EditBondedPickList).ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
				(.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(DropdownItem.EditBondedPickList).ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso
				Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(DropdownItem.EditBondedPickList).IsDataAction AndAlso
				Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(DropdownItem.EditBondedPickList).ControlPermissions.IsModal), Boolean) AndAlso
				CType(row.Value(.Grid_Columns.HasBondedPickList), Boolean) Then
				Grid_ButtonClick(sender, GRID_EDITBONDEDPICKLISTBUTTON, row)
			End If
		End With
	End Sub
#End Region

#Region "Button Events"

	''' <summary>
	''' Marks the grid data stale and sets the flag, so the following Refresh shows the results if
	''' the filters are valid.
	''' </summary>
	Public Sub FilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' Dirty the GRID_DATA
			Grid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End With
	End Sub
	''' <summary>
	''' Resets the spawn parameters and the location filter, and clears the flag so that Refresh
	''' keeps the results hidden.
	''' </summary>
	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' Dirty the GRID_DATA
			Grid_DATA.CacheItem = Nothing

			' Clear all filters
			_cfg.SpawnParameters = New SpawnParameters

			.LocationIDFilterComboBox.SelectedValue = Nothing
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End With
	End Sub

	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' After collapsing, focus moves to the tab stop that follows the first control in the
		' content panel.
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
	End Sub
	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()
	End Sub

#End Region

#Region "Filter Events"
	''' <summary>
	''' On any change to the location filter, the Filter button is enabled only when the filters
	''' validate, and the grid data is marked stale.
	''' </summary>
	Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
				End If
				' Dirty the GRID_DATA
				Grid_DATA.CacheItem = Nothing
				' Once the screen is running, a changed filter hides the results until Filter is
				' pressed again. During start-up, the flag and the panel are left for Refresh to
				' decide.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.FatalErrorType.Unknown, Nothing, ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
#End Region

End Class
End Namespace
