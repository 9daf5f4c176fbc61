' Drives a searchable list screen of product flags, with a filter panel and a grid tab. Initialise
' builds the helper objects (Fields, CustomMethods, DataBinder, BusinessLogic, Controller, View),
' passing each this configuration, and must run before the other members, which read them through
' the properties. ShowScreen clears the cached filter items and the grid, then calls Refresh.
' Refresh decides whether to reload the filters and whether to show the content panel, then
' refreshes the selected tab. Failures in Initialise and Refresh go to SetAbortAndClose and are
' then reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers


Namespace Product_Flag.List


Public Class Configuration
	Inherits CloudStreet.WinForms.Base.Configuration


#Region " Declaratons "

	''' <summary>
	''' These helpers stay Nothing until Initialise creates them, so the properties that expose them
	''' return Nothing if read earlier.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods

	''' <summary>
	''' Initialise sets this to False, and ShowScreen sets it to True only after its own Refresh.
	''' The first Refresh therefore always reloads the filters and hides the content unless the
	''' screen was spawned with a call value.
	''' </summary>
	Public Shadows Property IsInitialised As Boolean = False
	''' <summary>
	''' When the filters are valid, Refresh shows the content only if this is True. A spawn with a
	''' visible filter value also sets it.
	''' </summary>
	Public Shadows Property IsFilterButtonClicked As Boolean = False

	' Preserved Options
	Public Shadows Property SpawnParameters As SpawnParameters
	Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

#End Region


#Region " Properties "

	''' <summary>
	''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are resolved
	''' late-bound at run time.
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

	Friend Shadows ReadOnly Property Fields() As Fields
		Get
			Return _fields
		End Get
	End Property

	''' <summary>
	''' True only when the focused control on the content panel is named exactly "CancelButton".
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	Friend ReadOnly Property CustomMethods() As CustomMethods
		Get
			Return _customMethods
		End Get
	End Property

#End Region


#Region " Initialise "

	Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
		Me.SpawnParameters = spawnParameters

		' Clearing the flag means a screen that is initialised again goes through the first-show
		' path in Refresh.
		IsInitialised = False
		MyBase.ClearAbortAndClose()
		MyBase.ScreenName = "Product_Flag.List"
		MyBase.ScreenTitle = "Product Flags"

		Try
			' --- Initialise Dependant Objects ---
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

			' --- Custom Initialise ---
			_customMethods.Initialise()

			Fields.Tabs.SelectDefaultTab(True)
			_view.Initialise()

		Catch ex As Common.Structures.ScreenDataException
			' A ScreenDataException carries its own error type and user message. Any other
			' exception is passed as the exception object under the generic Exception error type.
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			' This runs after either catch, or after a clean run in which the abort flag was
			' already set, and reports the failure to the main form.
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

		End Try
	End Sub

#End Region

	''' <summary>
	''' Applies the configured permission type to the grid tab, the grid save button and every
	''' filter control listed.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.GridTab.ControlPermissions.ApplyPermissionType()
			.GridSaveButton.ControlPermissions.ApplyPermissionType()
			.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
			.ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.SearchRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
			.IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.ProductVarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.VintageFilterTextBox.ControlPermissions.ApplyPermissionType()
			.ExciseCodeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.AddedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
			.IsPendingFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsWebAlwaysFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsWebIfStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsWebBondedFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsWebDutyPaidFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.HasStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
		End With

	End Sub


#Region " Life Cycle "

	Public Overrides Sub ShowScreen()
		Fields.Tabs.SuspendDrawing()
		' Events stay suppressed while the cached filter items and the grid cache are cleared, so
		' that emptying the grid does not trigger handlers.
		WFSV.IsSuppressEvents = True
		FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.SearchRegionID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ExciseCodeID_CACHEITEM = Nothing
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()
		WFSV.IsSuppressEvents = False
		Refresh()
		' Set only after Refresh, so that the Refresh above runs with the flag in whatever state
		' Initialise or an earlier ShowScreen left it.
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			Fields.Tabs.SuspendDrawing()
			' Reloads the filters unless the screen is initialised, the binder is clean and the
			' filter panel data is valid. For example, initialised, IsDirty False and valid data
			' skip the reload; IsDirty True forces it.
			If Not(IsInitialised AndAlso DataBinder.IsDirty = False) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
				_dataBinder.RefreshMainFilters()
			End If

			' Hides the content when the filters are invalid, or on a first show without a spawn
			' call value. Otherwise the content shows only if the filter button flag is set, for
			' example by a spawn with a visible filter value.
			If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
				IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
			Else
				If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
				IsContentShowing = IsFilterButtonClicked
			End If

			SetContentPanelVisibility(IsContentShowing)

			' Only the "Grid" tab is handled. Its data reloads only while the content is showing,
			' but its control permissions are refreshed either way.
			Select Case Fields.Tabs.SelectedTab
				Case "Grid"
					If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					_businessLogic.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.REFRESH, Nothing)
			End Select
			MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
			SelectInitialControl()
			If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			' Collapses the filter panel only when the content is showing and the WFSV
			' auto-collapse setting is on. In every other case the panel is expanded.
			If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing) Else CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)

			Fields.Tabs.ResumeDrawing()
		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If IsAbortAndClose Then
				' On abort the dirty flag is cleared and the grid permissions are refreshed before
				' the critical error is reported.
				DataBinder.IsDirty = False
				BusinessLogic.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.REFRESH, Nothing)
				MainForm.ScreenCriticalError(Me, Nothing)
			End If
		End Try
	End Sub

	Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub


	Public Overrides Sub SelectNext()
		' Guards against being called before Initialise has created Fields and its tabs.
		If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
	End Sub

	Public Overrides Sub SelectPrevious()
		If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
	End Sub

#End Region

#Region " Select "

	''' <summary>
	''' Falls back to the first filter control when no initial control has been set.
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
		' Moves among tab-stop controls, including nested ones, and wraps around at either end.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstFilter()
		' Starts from the collapse button in the expanded filter panel and moves forward, so focus
		' lands on the next tab stop after that button.
		CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub

	''' <summary>
	''' The content panel is looked up in the main form's screen dock. If it is missing, the method
	''' exits without changing the collapse button. The collapse button is enabled only while the
	''' content is visible and is read-only otherwise.
	''' </summary>
	Friend Sub SetContentPanelVisibility(isVisible As Boolean)
		With Fields
			Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
			If contentPanel Is Nothing Then Exit Sub
			contentPanel.Visible = isVisible
			If isVisible Then
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ENABLED
			Else
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.READONLY
			End If
		End With
	End Sub
#End Region

End Class

End Namespace
