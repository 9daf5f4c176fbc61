Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Enums.CloudStreet.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Reports.BrokingBondedStock
Imports QUAVIRA.Common.Resources
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.BrokingBondedStock.Editor
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.Product.Selector

Namespace BrokingBondedStock.List
Public Class BusinessLogic

#Region " Declarations "

	Private ReadOnly _cfg As Configuration
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

#End Region

#Region " Constructors "

	''' <summary>
	''' The configuration supplies the fields, data binder and refresh used by every handler.
	''' </summary>
	Public Sub New(config As Configuration)

		' Initialise the business layer 
		_cfg = config

	End Sub

#End Region

#Region " Events "

	''' <summary>
	''' Add a new broking bonded stock 
	''' </summary>
	Public Sub ADDBROKINGBONDEDSTOCKBUTTON_Click(sender As Object, e As EventArgs)

		With _cfg.Fields

			' A new record is prefilled from the current client, location and product filters, any
			' of which may be Nothing.
			Dim oScreenResult As ScreenResult = App.MainForm.OpenDialog( _
				GetType(Editor.Configuration),
				New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID,
												 .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
												 .ProductID = _cfg.Fields.ProductID})

			' A cancelled editor still triggers a refresh when it reports row version validation,
			' so the list does not keep showing rows that changed elsewhere.
			If ((oScreenResult.Result <> DialogResult.Cancel) OrElse (oScreenResult.HasRowVersionValidation)) Then
				_cfg.Refresh()
			End If

			' Runs on its own after any refresh above, so a cancel always returns focus to the
			' first filter.
			If oScreenResult.Result = DialogResult.Cancel Then
				_cfg.SelectFirstFilter()
			End If

		End With

	End Sub

	Public Sub CalculateStockButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			' The result is ignored here because CalculateStock already shows any failure to the
			' user.
			_cfg.BusinessLogic.CalculateStock()

		End With
	End Sub

	''' <summary>
	''' Export the report 
	''' </summary>
	Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

		With _cfg.Fields
			Try
				' The export uses the current filter values, not the rows in the grid.
				Dim oReport As IReport = New Excel.Report(.ClientID, .ProductID, .LocationIDFilterComboBox.SelectedValue)
				Dim oReportHelper As ReportHelper = New ReportHelper(oReport)

				' OpenAsExcel returns False and leaves the reason in ErrorMessage.
				If Not oReportHelper.OpenAsExcel Then
					MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
				End If
			Catch ex As CacheItemException
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.UserErrorMessage)
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
			End Try
		End With

	End Sub


	''' <summary>
	''' Handle window key shortcuts.
	''' </summary>
	''' <param name="e"></param>
	Public Sub KeyDown(e As KeyEventArgs)

		Try

			With _cfg

				' Standard key assignments checked on the Main Form
				'   F10  Close window
				'   F11  Refresh the screen and data
				If e.KeyCode = Keys.F11 Then Exit Sub

				' Standard key assignments
				'   Alt+C  Close mdi window or dialog
				If e.Alt And e.KeyCode = Keys.C Then Exit Sub


				'   F4   Toggle expand and collapsing of the filter panel
				If e.KeyCode = Keys.F4 Then
					' A filter panel column of width zero means the panel is collapsed, so F4
					' highlights Expand; otherwise it highlights Collapse.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Exit Sub
				End If

				'   Alt+F  Filter grids
				If e.Alt And e.KeyCode = Keys.F Then

					' Standard screen control
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				'   Alt+L  Clear filter selection
				If e.Alt And e.KeyCode = Keys.L Then

					' Standard screen control
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub

				End If

			End With

		Catch er As ScreenDataException

			_cfg.SetAbortAndClose(er.ErrorType, er.Message, , er.ParameterText, er.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(, , ex)

		Finally

			' Runs after either catch, and also if the abort flag was already set, so a critical
			' error always ends in the screen error handling.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Show the tab data in a grid control 
	''' </summary>
	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

		' Initialise the grid
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		' Refresh the grid but only if it has not been initialised, or the cached data has changed
		If Not _cfg.IsInitialised OrElse _
		   _cfg.Fields.Grid.IsDirty OrElse _
		   Not Grid_DATA.IsValid Then

			' Refresh the grid from the cache
			_cfg.DataBinder.Refresh_Grid()

			' Update grid tab
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full

		End If
	End Sub

	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

		With _cfg.Fields

			' Set the button sub action
			Select Case buttonName

				Case "GRID_EDITBROKINGBONDEDSTOCKBUTTON"

					' Edit the Broking record

					' Ignore the action if there's no data on the row
					If row.Value(Fields.Grid_Columns.BrokingBondedStockID) Is Nothing Then
						Return
					End If

					' Open record selected
					Dim oScreenResult As ScreenResult = App.MainForm.OpenDialog( _
						GetType(Screens.BrokingBondedStock.Editor.Configuration),
						New Screens.BrokingBondedStock.Editor.SpawnParameters With {
							.BrokingBondedStockID = row.Value(Fields.Grid_Columns.BrokingBondedStockID)})

					' Refresh data if the record has been edited
					If (oScreenResult.Result <> DialogResult.Cancel) OrElse (oScreenResult.HasRowVersionValidation) Then
						_cfg.Refresh()
					End If

			End Select

		End With

	End Sub

	''' <summary>
	''' Row double click - edit 
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="row"></param>
	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
		With _cfg.Fields

			' Double click edits only under the same permission as the edit button: Full, or
			' UpdateDeleteOnly when the button is neither a data action nor modal.
			If (Fields.Grid_Columns.EditBrokingBondedStockButton.ControlPermissions.CurrentPermissionType = PermissionType.Full) OrElse
			   (Fields.Grid_Columns.EditBrokingBondedStockButton.ControlPermissions.CurrentPermissionType = PermissionType.UpdateDeleteOnly AndAlso
				Not Fields.Grid_Columns.EditBrokingBondedStockButton.IsDataAction AndAlso
				Not Fields.Grid_Columns.EditBrokingBondedStockButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_EDITBROKINGBONDEDSTOCKBUTTON", row)
			End If
		End With
	End Sub

	''' <summary>
	''' Clicked the Filter button - Fetch grid data (based on the current filter criterion).
	''' </summary>
	Public Sub FilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' Dropping the cache forces a refetch, and the flag must be set before Refresh so that
			' the refresh applies the filter.
			Grid_DATA.CacheItem = Nothing

			' Initiate filter
			_cfg.IsFilterButtonClicked = True

			' Refresh screen
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' Clear the filter selection 
	''' </summary>
	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			' Remove the old cached data
			Grid_DATA.CacheItem = Nothing

			' Clear all stored parameters
			_cfg.SpawnParameters = New SpawnParameters

			' Clear the filter
			.ClientID = Nothing
			.ClientIDFilterSelector.Value = Nothing
			.ProductID = Nothing
			.ProductIDFilterSelector.Value = Nothing
			.LocationIDFilterComboBox.SelectedValue = Nothing

			' Initiate filter
			_cfg.IsFilterButtonClicked = False

			' Refresh screen
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' Collapse filter panel
	''' </summary>
	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

		' Select first control
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
	End Sub

	''' <summary>
	''' Expand filter panel
	''' </summary>
	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()
	End Sub

#End Region

#Region " Client ID "
	Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			Dim oScreenResult As ScreenResult = App.MainForm.OpenDialog(
				GetType(Client.Selector.Configuration),
				New Client.Selector.SpawnParameters With {.ClientID = Nothing})
			' A cancelled selector leaves the current client filter unchanged.
			If oScreenResult.Result = DialogResult.Cancel Then Exit Sub
			' Both the ID and the display name come from the selector's fields; the cast fails if
			' it returns another fields type.
			.ClientID = CType(oScreenResult.Fields, Client.Selector.Fields).ClientID
			.ClientIDFilterSelector.Value = CType(oScreenResult.Fields, Client.Selector.Fields).ClientName
		End With
	End Sub
#End Region

#Region " Product ID "
	Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			Dim oScreenResult As ScreenResult = App.MainForm.OpenDialog(
				GetType(Product.Selector.Configuration),
				New Product.Selector.SpawnParameters With {.ProductID = Nothing})
			If oScreenResult.Result = DialogResult.Cancel Then Exit Sub
			.ProductID = CType(oScreenResult.Fields, Product.Selector.Fields).ProductID
			.ProductIDFilterSelector.Value = CType(oScreenResult.Fields, Product.Selector.Fields).ProductFullName
		End With
	End Sub

#End Region

#Region " Filters "

#Region " Client ID "
	Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' Update filter permission
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisplayOnly
				End If

				' Remove the old cached data
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then

					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)

				End If

				' Update screen state to display current filter values
				RefreshState()

			End With

		Catch er As ScreenDataException

			_cfg.SetAbortAndClose(er.ErrorType, er.Message, , er.ParameterText, er.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(, , ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
#End Region

#Region " Product ID "
	''' <summary>
	''' Same handling as the client filter.
	''' </summary>
	Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' Update filter permission
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisplayOnly
				End If

				' Remove the old cached data
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then

					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)

				End If

				' Update screen state to display current filter values
				RefreshState()

			End With

		Catch er As ScreenDataException

			_cfg.SetAbortAndClose(er.ErrorType, er.Message, , er.ParameterText, er.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(, , ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
#End Region

#Region " Location ID "
	''' <summary>
	''' Same handling as the client filter.
	''' </summary>
	Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' Update filter permission
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisplayOnly
				End If

				' Remove the old cached data
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then

					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)

				End If

				' Update screen state to display current filter values
				RefreshState()

			End With

		Catch er As ScreenDataException

			_cfg.SetAbortAndClose(er.ErrorType, er.Message, , er.ParameterText, er.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(, , ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try
	End Sub
#End Region

#End Region

#Region " State Functions "

	Protected Function GetState() As State
		With _cfg.Fields

			' There is no grid data when there is no cache item or its data is empty.
			Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
		End With
	End Function

	''' <summary>
	''' Update the screen state based on the current configuration.
	''' </summary>
	Public Sub RefreshState()

		Try
			With _cfg.Fields

				_currentState = GetState()

				' Reset main screen control permissions
				.GridTab.ControlPermissions.ResetState()

				' Reset local control permissions
				.ExportReportButton.ControlPermissions.ResetState()

				' No grid data
				If _currentState.HasNoGridData Then

					' Nothing to export
					.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.DisplayOnly

				End If

				' Update local control permissions
				.ExportReportButton.ControlPermissions.ApplyPermissionType()

				' Update main screen control permissions based on screen state and objects
				.GridTab.ControlPermissions.ApplyPermissionType()

			End With

		Catch er As ScreenDataException

			_cfg.SetAbortAndClose(er.ErrorType, er.Message, , er.ParameterText, er.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(, , ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	Friend Function CalculateStock() As Boolean
		With _cfg.Fields
			Dim oResult As ProcResult
			Dim oSuccess As Boolean = True

			' Runs with no parameters, so the recalculation does not use the client, product or
			' location filter.
			oResult = DataLayer.BrokingBondedStock_CalcStockQty.Execute(Nothing)
			If Not oResult.Success Then
				oSuccess = False
				' Only failures that are not validation failures are logged, but the user sees the
				' message in both cases.
				If oResult.IsNotValidation Then MainForm.LogScreenProcResultError(oResult)
				MessageBoxHelper.ShowOK(oResult.UserErrorMessage())
			End If
			' Refreshes whether or not the calculation succeeded.
			_cfg.Refresh()

			Return oSuccess
		End With
	End Function
#End Region

End Class
End Namespace
