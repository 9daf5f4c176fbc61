#Region " Imports "

Imports System.ComponentModel
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Base

#End Region

Namespace PurchaseOrder_GRNIAnalysis.List

  ''' <summary>
  ''' Holds the screen's parts and lifecycle. Initialise creates each part once, and later calls
  ''' reuse them.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Configuration Classes "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region " State "

		Public Property IsInitialised As Boolean = False
		''' <summary>
		''' Refresh shows the content panel only while this is True and the filters are valid. It
		''' starts as True.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True

#End Region

#Region " Other "

    Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

		Friend ReadOnly Property Screen
			Get
				Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

    Friend Shadows ReadOnly Property Fields As Fields
      Get
				Return CType(_fields, Fields)
      End Get
    End Property

#End Region

#Region " Calculated Properties "

		''' <summary>
		''' Is the cancel button active
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Dim isShowing As Boolean

				isShowing = (Screen.ActiveControl.Name = "CancelButton")
				Return isShowing
			End Get
		End Property

#End Region

#Region " Life Cycle "

		''' <Summary>
		''' Initialise all configuration settings
		''' </Summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

			' Cleared first so that any Refresh during setup runs RefreshMainFilters, which resets
			' the filters and loads the default date.
			IsInitialised = False

			ClearAbortAndClose()
      ScreenName = Constants.ScreenName
      ScreenTitle = Constants.ScreenTitle

			Try
				' Fields must exist before the other parts, because their constructors take this
				' configuration and read Fields from it.
				If _fields Is Nothing Then _fields = New Fields(Me)

				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' Controller must come after BusinessLogic, because its constructor binds handlers
				' to config.BusinessLogic. The Nothing checks mean a repeated Initialise does not
				' attach the handlers twice.
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Me.Fields.Tabs.SelectDefaultTab()

				_view.Initialise()
			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				' A ScreenDataException carries its own error type and user message. Any other
				' exception is treated as unresolvable. In both cases the Finally block reports a
				' critical error.
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.UnResolvable, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Apply initial permissions
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.ExportReportButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
				.SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.CurrencyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Initialise all display settings before showing the screen
		''' </summary>
		Public Overrides Sub ShowScreen()
			'this is required for certain screens to prevent the tabs from re-drawing changes as they happen for instance Edit Purchase Order screen
			Me.Fields.Tabs.SuspendDrawing()

			'clear and reset all necessary cached data
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

			' The cached currency list and grid data are dropped so that opening the screen again
			' fetches fresh data. Events stay suppressed meanwhile so that clearing the grid fires
			' no handlers.
			FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Nothing

			Grid_DATA.CacheItem = Nothing

			Me.Fields.Grid.Clear()

			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

			Refresh()

			' Set only after this first Refresh, so that the first Refresh still resets the
			' filters to their defaults.
			IsInitialised = True
		End Sub


#End Region

#Region " Refresh "

    ''' <summary>
    ''' Refresh all necessary components and state
    ''' </summary>
    Public Overrides Sub Refresh()
			Try
				'this is required for certain screens to prevent the tabs from re-drawing changes as they happen for instance Edit Purchase Order screen
				Me.Fields.Tabs.SuspendDrawing()

				' Refresh the data.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If
				
				If Not _dataBinder.Filters_IsValid() Then
					IsContentShowing = False

					'reshow the first tab without refreshing from initial state every time as it clears all the data
					Me.Fields.Tabs.SelectDefaultTab(False)
				Else
					'content panel should be visible only after the filter button has been clicked
					'this makes the screen appear fresh each time the screen is opened.
					IsContentShowing = Me.IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				Select Case Me.Fields.Tabs.SelectedTab
					Case Constants.TAB_GRID
						' The grid is queried only while content is showing, so invalid filters
						' never trigger a data call.
						If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
				End Select

				MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				_businessLogic.RefreshState()

				' Select control.
				SelectInitialControl()

				' Refresh the menu item counts.
				If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The panel collapses only when content shows and the auto-collapse setting is on.
				' Otherwise it stays expanded.
				If Me.IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
				End If

				Me.Fields.Tabs.ResumeDrawing()
			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.UnResolvable, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
    End Sub

#End Region

#Region " View "

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region " Event Handlers "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Select "

    Public Overrides Sub SelectNext()
			If (Me.Fields IsNot Nothing) AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
			If (Me.Fields IsNot Nothing) AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
		End Sub

		''' <summary>
		''' Select the appropriate filter for initial state of screen
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If MyBase.InitialControl IsNot Nothing Then
				' Specific control passed
				MyBase.InitialControl.Focus()
				MyBase.InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub


		''' <summary>
		'''   Select the next control; skips non-tabstop controls by default
		'''   Overload: traverses child controls by default
		''' </summary>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Arguments are: forward or back, tab stops only, nested controls, and wrap around at
			' the end.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		''' <summary>
		''' Select the initial control on the filter panel
		''' </summary>
		Friend Sub SelectFirstFilter()
			' Starts from the collapse button so that focus lands on the first tab-stop filter
			' control after it.
			MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

#End Region

#Region " Methods "

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Me.Fields
				Dim pnlContent As CloudStreet.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
				' Does nothing when the dock has no content panel.
				If pnlContent Is Nothing Then Exit Sub

				pnlContent.Visible = isVisible

				' The collapse button shows only while content is visible, and is hidden
				' otherwise.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
				End If
			End With
		End Sub

#End Region


	End Class

End Namespace
