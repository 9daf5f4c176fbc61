Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Variety.List

''' <summary>
''' Owns the screen's parts and drives its life cycle. Initialise builds the parts, ShowScreen
''' clears and loads the screen once, and Refresh decides on each pass whether the filters are reset
''' and whether the grid content is shown.
''' </summary>
Public Class Configuration
	Inherits CloudStreet.WinForms.Base.Configuration

#Region " Declaratons "

	''' <summary>
	''' Each part is created at most once, in Initialise, so later Initialise calls reuse the same
	''' instances.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	''' <summary>
	''' Stays False until ShowScreen's first Refresh has run, so that first pass resets the search
	''' text and hides the content.
	''' </summary>
	Public Property IsInitialised As Boolean = False
	''' <summary>
	''' Set by the Filter button or by a visible filter spawn value. Refresh shows the content only
	''' when this is True.
	''' </summary>
	Public Property IsFilterButtonClicked As Boolean = False

	Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

	''' <summary>
	''' Typed Object, so calls such as ActiveControl on it are bound at run time.
	''' </summary>
	Friend ReadOnly Property Screen As Object
		Get
			Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

	''' <summary>
	''' Hides the base Fields with the screen's own typed Fields, returning the same _fields
	''' instance.
	''' </summary>
	Friend Shadows ReadOnly Property Fields() As Fields
		Get
			Return _fields
		End Get
	End Property

	''' <summary>
	''' True only when the active control's name is exactly "CancelButton".
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

#End Region

#Region " Initialise "

	Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
		Me.SpawnParameters = spawnParameters

		IsInitialised = False
		MyBase.ClearAbortAndClose()
		MyBase.ScreenName = "Variety.List"
		MyBase.ScreenTitle = "Varieties"

		Try
			' The order matters: Controller's constructor reads Fields and BusinessLogic to attach
			' handlers, so both must exist before it is created.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

			Fields.Tabs.SelectDefaultTab(True)
			_view.Initialise()

		Catch ex As Common.Structures.ScreenDataException
			' A ScreenDataException passes on its own error type and messages. Any other exception
			' is reported as a generic Exception.
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			' Either catch sets the abort flag, and the screen is then reported as a critical
			' error.
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

		End Try
	End Sub

#End Region

	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.GridCancelButton.ControlPermissions.ApplyPermissionType()
			.GridSaveButton.ControlPermissions.ApplyPermissionType()
			.GridTab.ControlPermissions.ApplyPermissionType()
			.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
		End With

	End Sub


#Region " Life Cycle "

	Public Overrides Sub ShowScreen()
		Fields.Tabs.SuspendDrawing()

		' Events are suppressed while the cache and grid are emptied, so grid handlers do not
		' react to the clear.
		WFSV.IsSuppressEvents = True
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()
		WFSV.IsSuppressEvents = False
		Refresh()

		' Set only after Refresh, so that first Refresh runs with IsInitialised False.
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			Fields.Tabs.SuspendDrawing()

			' Filters reload on the first pass or when the DataBinder is dirty. Otherwise the
			' user's search text is kept.
			If Not (IsInitialised AndAlso DataBinder.IsDirty = False) Then
				_dataBinder.RefreshMainFilters()
			End If

			' For example, on the first show with no spawn call value, IsInitialised is False, so
			' the content is hidden and the default tab is selected.
			If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
				IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
			Else
				' A visible filter spawn value counts as pressing Filter.
				If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
				IsContentShowing = IsFilterButtonClicked
			End If

			SetContentPanelVisibility(IsContentShowing)

			Select Case Fields.Tabs.SelectedTab
				Case "Grid"
					' The grid loads only while its content is visible, but its permissions are
					' refreshed either way, so Save and Cancel follow the grid's dirty state.
					If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					_businessLogic.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.REFRESH, Nothing)
			End Select
			MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
			SelectInitialControl()
			If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			' Collapses only when content is showing and auto-collapse is set. Otherwise the
			' filter panel is expanded.
			If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing) Else CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)

			Fields.Tabs.ResumeDrawing()
		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
		End Try
	End Sub

	Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectNext()
		If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
	End Sub

	Public Overrides Sub SelectPrevious()
		If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
	End Sub

#End Region

#Region " Select "

	''' <summary>
	''' With no initial control set, focus falls back to the first filter.
	''' </summary>
	Public Overrides Sub SelectInitialControl()
		If Me.InitialControl IsNot Nothing Then
			Me.InitialControl.Focus()
			Me.InitialControl.Select()
		Else
			SelectFirstFilter()
		End If
	End Sub

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstFilter()
		' Moves focus to the next tab-stop control after the collapse button inside the expanded
		' filter panel, wrapping if needed.
		CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub

	Friend Sub SetContentPanelVisibility(isVisible As Boolean)
		With Fields
			Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
			' Does nothing when the content panel is not docked.
			If contentPanel Is Nothing Then Exit Sub
			contentPanel.Visible = isVisible
			If isVisible Then
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ENABLED
			Else
				' While the content is hidden, the collapse button is read-only, so the filter
				' panel stays open.
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.READONLY
			End If
		End With
	End Sub
#End Region

End Class

End Namespace
