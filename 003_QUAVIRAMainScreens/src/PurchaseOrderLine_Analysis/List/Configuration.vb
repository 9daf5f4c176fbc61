' Sets up and drives the purchase line analysis list screen. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View helpers, each given this configuration, then
' selects the default tab and initialises the view. ShowScreen empties the shared filter and grid
' cache items and the grid, runs Refresh, and only then sets IsInitialised, so that first Refresh
' takes the new-screen path. Refresh reloads filters when needed, decides whether the content
' panel shows, reloads the grid on the Grid tab, then updates state, focus and the filter panel.
' Errors in Initialise or Refresh set abort-and-close and go to MainForm.ScreenCriticalError.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Enumerations

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Helpers

Namespace PurchaseOrderLine_Analysis.List
Public Class Configuration
	Inherits CloudStreet.WinForms.Base.Configuration

	Private _view As [View]
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	Public Property IsInitialised As Boolean = False
	Public Property IsFilterButtonClicked As Boolean = False
	Public Shadows Property SpawnParameters As SpawnParameters

	Friend ReadOnly Property Screen() As Object
		Get
			Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
		End Get
	End Property
	Friend ReadOnly Property BusinessLogic() As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property
	Friend ReadOnly Property DataBinder() As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property
	Friend ReadOnly Property Fields() As Fields
		Get
			Return _fields
		End Get
	End Property
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' True only when the focused control on the content panel is named "CancelButton".
			Return (Me.Screen.ActiveControl.Name = "CancelButton")
		End Get
	End Property

	Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

		Me.SpawnParameters = spawnParameters

		' Resetting this makes the next Refresh act as a first open, where RefreshMainFilters
		' clears the filters and applies any spawn values.
		Me.IsInitialised = False
		Me.ClearAbortAndClose()
		Me.ScreenName = "PurchaseOrderLine_Analysis.List"
		Me.ScreenTitle = "Purchase Analysis"

		Try

			' Helpers are created only once, so a repeated Initialise reuses the existing
			' instances and their state.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New [View](Me)

			Me.Fields.Tabs.SelectDefaultTab()

			_view.Initialise()

		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			Me.SetAbortAndClose(ErrorType.Unspecified, exception:=ex)

		Finally
			' Runs after either catch, so both exception types reach the critical error handler.
			If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
		End Try

	End Sub
	Public Overrides Sub ApplyInitialPermissions()

		With Me.Fields

			.ExportReportButton.ControlPermissions.ApplyPermissionType()
			.GridTab.ControlPermissions.ApplyPermissionType()
			.PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
			.ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
			.ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.OrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

		End With

	End Sub
	Public Overrides Sub ShowScreen()

		Me.Fields.Tabs.SuspendDrawing()

		' Events stay suppressed while the caches and grid are emptied, so change handlers do not
		' react to the clearing.
		WFSV.IsSuppressEvents = True

		' Clear all cacheitems when 1st time opening screen
		FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = Nothing
		Grid_DATA.CacheItem = Nothing

		Me.Fields.Grid.Clear()

		WFSV.IsSuppressEvents = False

		Refresh()

		' Set after Refresh so the first Refresh still sees an uninitialised screen.
		Me.IsInitialised = True

	End Sub
	Public Overrides Sub Refresh()

		Try

			Me.Fields.Tabs.SuspendDrawing()

			' Auto-refresh drop-down filters on the panel (i.e. when screen resizes to 0 and back up)
			If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
				_dataBinder.RefreshMainFilters()
			End If

			' AndAlso binds tighter than OrElse, so content is hidden when the filters are
			' invalid, or on a first open with no spawn value.
			If Not _dataBinder.Filters_IsValid() OrElse Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised Then

				Me.IsContentShowing = False
				Me.Fields.Tabs.SelectDefaultTab(False)

			Else

				' A spawn call carrying a visible filter value counts as a filter button click, so
				' content shows at once.
				If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True

				Me.IsContentShowing = Me.IsFilterButtonClicked

			End If

			SetContentPanelVisibility(Me.IsContentShowing)

			Select Case Me.Fields.Tabs.SelectedTab

				Case "Grid"
					' The grid is loaded from the server only when content is visible, so hidden
					' content costs no data call.
					If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

			End Select

			Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

			_businessLogic.RefreshState()

			Me.SelectInitialControl()

			' Refresh menu counts
			If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			' keep panel open with no data loaded and return to filter screen
			If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
				App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
			Else
				App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
			End If

			Me.Fields.Tabs.ResumeDrawing()

		Catch ex As QUAVIRA.Common.Structures.ScreenDataException
			Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			Me.SetAbortAndClose(exception:=ex)

		Finally
			If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
		End Try

	End Sub
	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function
	Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectNext()
		If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
	End Sub
	Public Overrides Sub SelectPrevious()
		If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
	End Sub
	Public Overrides Sub SelectInitialControl()
		If Not Me.InitialControl Is Nothing Then
			Me.InitialControl.Focus()
			Me.InitialControl.Select()
		Else
			' Falls back to the first filter when no initial control is set.
			SelectFirstFilter()
		End If
	End Sub

	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
		Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub
	Friend Sub SelectFirstFilter()
		Dim filterPanel As LayoutPanel
		filterPanel = Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
		' Moving forward from the collapse button lands focus on the first tab-stop control after
		' it in the expanded filter panel.
		filterPanel.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub
	Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

		With Me.Fields
			Dim panel As LayoutPanel

			panel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

			' If the content panel is not in the dock, neither its visibility nor the collapse
			' button permission changes.
			If panel Is Nothing Then Exit Sub

			panel.Visible = isVisible

			' The collapse button shows only while content is visible.
			If isVisible Then
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
			Else
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
			End If

		End With
	End Sub

End Class
End Namespace
