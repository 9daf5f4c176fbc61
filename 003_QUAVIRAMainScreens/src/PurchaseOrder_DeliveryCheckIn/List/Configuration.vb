' Sets up and drives the Delivery Check-In list screen on top of the framework's base
' Configuration. Initialise builds the Fields, DataBinder, BusinessLogic, Controller and View
' helpers, passing each one this object so they can reach one another through it. ShowScreen
' clears cached filter and grid data and then calls Refresh. Refresh reloads filters, decides
' whether the content panel is shown and refreshes only the selected tab. IsInitialised and
' DeliveryCheckInReportTab_IsInitialised tell a first refresh apart from later ones. Failures in
' Initialise and Refresh go through SetAbortAndClose and then MainForm.ScreenCriticalError.
Imports System.Collections.Generic
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.SimpleTypes.Enums
Imports QUAVIRA.Common.Data.SharedPurchases
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Actions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Buttons
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrder_DeliveryCheckIn.List
    Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		''' <summary>
		''' IsFilterButtonClicked starts as True, so content is shown on the first refresh whose
		''' filters are valid, without waiting for a filter click.
		''' </summary>
		Public Sub New()
			IsInitialised = False
			IsScreenTabFilterRefreshInProgress = False
			DeliveryCheckInReportTab_IsInitialised = False
			IsFilterButtonClicked = True
		End Sub

		Public Property IsInitialised() As Boolean

		Public Property IsScreenTabFilterRefreshInProgress() As Boolean

		Public Property DeliveryCheckInReportTab_IsInitialised() As Boolean

		Public Property IsFilterButtonClicked() As Boolean

		''' <summary>
		''' Looks up the content panel by id on every read instead of caching it.
		''' </summary>
		Friend ReadOnly Property Screen()
			Get
				Screen = ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

		Friend Shadows ReadOnly Property Fields() As Fields
			Get
				Return _fields
			End Get
		End Property

		''' <summary>
		''' True only when the focused control in the content panel has the name "CancelButton".
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Property SpawnParameters As SpawnParameters

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Clearing both initialised flags here makes the next Refresh take its first-show path
		''' again.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False
			DeliveryCheckInReportTab_IsInitialised = False
			ClearAbortAndClose()
			ScreenName = "PurchaseOrder_DeliveryCheckIn.List"
			ScreenTitle = "Delivery Check-In"

			Try
				' The order matters: the Controller constructor subscribes to events on Fields and
				' BusinessLogic, so both must exist first. The Nothing checks keep existing
				' instances when Initialise runs again, so handlers are not added twice.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorType.Rethrow, , ex)
			Finally
				' Finally runs after either catch block, so a failure in any step above ends in
				' ScreenCriticalError.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.AddPurchaseOrder_DeliveryCheckInMultiButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
				.DeliveryCheckInReportTab.ControlPermissions.ApplyPermissionType()
				.DeliveryLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
				.DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			' Events are suppressed while cached filter and grid data are cleared, so the clearing
			' does not run change handlers.
			WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = Nothing
			Fields.DeliveryCheckInReport_PurchaseOrderIDFilter = Nothing
			Grid_DATA.CacheItem = Nothing
			Grid_DATA.ChildCacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			' Refresh runs before IsInitialised becomes True, so it resets super filter values and
			' applies spawn parameters.
			Refresh()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				If Not IsInitialised Then BusinessLogic.ResetSuperFilterValues()
				' Main filters reload unless the screen is initialised, the binder is clean and
				' the filter panel data is valid. For example, an initialised, clean screen with
				' valid data skips the reload.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If

				' Content shows only when the filters are valid and IsFilterButtonClicked is set.
				' Invalid filters also return the tabs to the default tab.
				If Not _dataBinder.Filters_IsValid Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				If Not IsInitialised Then
					' Only on a first refresh can spawn parameters open the report tab with a
					' purchase order ID filter already set. IsScreenTabFilterRefreshInProgress is
					' True only while that value is assigned.
					If SpawnParameters.IsDeliveryCheckInReportTab Then
						Fields.Tabs.SelectTab("DeliveryCheckInReport")
						IsScreenTabFilterRefreshInProgress = True
						If SpawnParameters.DeliveryCheckInReport_PurchaseOrderID IsNot Nothing Then Fields.DeliveryCheckInReport_PurchaseOrderIDFilter = SpawnParameters.DeliveryCheckInReport_PurchaseOrderID
						IsScreenTabFilterRefreshInProgress = False
					End If
				End If

				' Only the selected tab is refreshed. Report tab filters reload on its first
				' showing or when their data is invalid. The report is bound only while content
				' shows, but the tab is marked initialised either way.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					Case "DeliveryCheckInReport"
						IsScreenTabFilterRefreshInProgress = True
						If Not DeliveryCheckInReportTab_IsInitialised OrElse Not TAB_DELIVERYCHECKINREPORT_FILTER_DATA.IsValid(Fields) Then
							_dataBinder.RefreshTabFilters_DeliveryCheckInReportTab()
						End If
						IsScreenTabFilterRefreshInProgress = False
						If IsContentShowing Then
							_dataBinder.DeliveryCheckInReportTab_BindReport()
							_view.DisplayDeliveryCheckInReportReportPanel()
						End If
						DeliveryCheckInReportTab_IsInitialised = True
				End Select

				ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
				_businessLogic.RefreshState()
				SelectInitialControl()
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content shows and auto-collapse is set.
				' Otherwise it is expanded.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				' Ends the drawing suspension started at the top of Refresh.
				Fields.Tabs.ResumeDrawing()

			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorType.Rethrow, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			GetScreenView = _view.CreateScreen()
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

		''' <summary>
		''' Focuses InitialControl when it is set. Otherwise focus goes to the first filter control.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' The search starts at the collapse button and moves forward, so the first tab-stop
			' control after it gets focus.
			ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
				' If no content layout panel is docked, nothing changes, including the collapse
				' button's permission.
				If layoutPanel Is Nothing Then Exit Sub

				layoutPanel.Visible = isVisible
				' The collapse button is usable only while content shows and is hidden otherwise.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
				End If
			End With
        End Sub

	End Class
End Namespace
