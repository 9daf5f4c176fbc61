' Sets up and drives the Combined Broking Report list screen. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View objects, and each one is given this
' configuration. ShowScreen then clears the cached filter and grid data and calls Refresh. Refresh
' reloads the filter lists when needed and decides from filter validity and IsFilterButtonClicked
' whether the content panel shows. It then reloads only the selected tab through BusinessLogic.
' Failures in Initialise and Refresh go through SetAbortAndClose, and MainForm.ScreenCriticalError
' runs whenever the abort flag ends up set.
Imports System.Windows.Forms
Imports System.Data

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace CombinedBrokingReport.List
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' IsFilterButtonClicked starts True, so the first Refresh shows the content panel as soon as the
  ''' filters are valid, without the user pressing Filter.
  ''' </summary>
  Public Sub New()
    Me.IsInitialised = False
    Me.IsFilterButtonClicked = True
  End Sub

#Region "Properties"

  Public Property IsInitialised As Boolean
  Public Property IsFilterButtonClicked As Boolean

  Public Property SpawnParameters As SpawnParameters

  Friend ReadOnly Property Screen As Object
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

  Friend ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Reset to False so that the Refresh run by ShowScreen reloads and clears the filter fields;
    ' ShowScreen sets it back to True afterwards.
    Me.IsInitialised = False
    ' Clears any abort flag left from an earlier run, so the Finally block won't report a critical
    ' error after a successful initialise.
    Me.ClearAbortAndClose()
    Me.ScreenName = "CombinedBrokingReport.List"
    Me.ScreenTitle = "Combined Broking Report"

    Try
      '#### Setup the configuration classes

      If _fields Is Nothing Then  '### Fields should already been created by the spawn base class
        _fields = New Fields(Me)
      End If

      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If
      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If
      ' Controller wires control events to BusinessLogic methods, so it must be created after
      ' Fields and BusinessLogic. The Nothing checks keep a repeated Initialise from building a
      ' second Controller and adding every handler twice.
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New View(Me)
      End If

      '#### Perform other init code

      Me.Fields.Tabs.SelectDefaultTab()

      _view.Initialise()

    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      ' Screen data errors carry their own error type and user message; any other exception is
      ' reported with error type 19 and the exception itself.
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .ExportReportButton.ControlPermissions.ApplyPermissionType()

      .GridTab.ControlPermissions.ApplyPermissionType()

      .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .VintageFilterTextBox.ControlPermissions.ApplyPermissionType()
      .FilterRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  Public Overrides Sub ShowScreen()
    Me.Fields.Tabs.SuspendDrawing()

    ' Events are suppressed while the cached lists and grid are cleared, so the handlers don't
    ' react to the emptied controls.
    WFSV.IsSuppressEvents = True

    FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = Nothing

    Grid_DATA.CacheItem = Nothing

    Me.Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False

    Me.Refresh()

    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Dim selectedTab As String

    Try
      Me.Fields.Tabs.SuspendDrawing()

      '#### Get base data and set up filters
      If Not FILTER_PANEL_DATA.IsValid(Me.Fields) OrElse Me.IsInitialised = False OrElse Me.DataBinder.IsDirty Then
        ' Filter lists are reloaded when the cached filter data fails its check, on the first
        ' refresh after Initialise, or when DataBinder.IsDirty is set.
        Me.DataBinder.RefreshMainFilters()
      End If

      ' Invalid filters always hide the content and return to the default tab; valid filters show
      ' content only once the Filter button has been clicked.
      If Not Me.DataBinder.Filters_IsValid Then
        Me.IsContentShowing = False
        Me.Fields.Tabs.SelectDefaultTab(False)
      Else
        Me.IsContentShowing = Me.IsFilterButtonClicked
      End If

      Me.SetContentPanelVisibility(Me.IsContentShowing)

      '#### Only refresh the currently selected tab
      selectedTab = Me.Fields.Tabs.SelectedTab
      Select Case selectedTab
        Case "Grid"
          If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
      End Select

      '#### Reset the filter panel scrollbars, which can get screwed up on narrow screens
      Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      Me.BusinessLogic.RefreshState()
      Me.SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      ' The filter panel collapses only when content is showing and the auto-collapse setting is
      ' on; in every other case it is expanded.
      If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
      Else
        CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If
      Me.Fields.Tabs.ResumeDrawing()

    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    If Me.Fields Is Nothing Then Exit Sub
    If Me.Fields.Tabs Is Nothing Then Exit Sub
    Me.Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields Is Nothing Then Exit Sub
    If Me.Fields.Tabs Is Nothing Then Exit Sub
    Me.Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstFilter()
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starts the tab-order search from the collapse button with wrap on, so focus lands on the
    ' first tab-stop control after it in the expanded filter panel.
    CType(Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Me.Fields
      Dim panel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

      ' Returns quietly when the docked content panel isn't found, leaving the collapse button's
      ' permission unchanged.
      If panel Is Nothing Then Exit Sub

      panel.Visible = isVisible

      ' The collapse button is enabled only while content is visible and is hidden otherwise.
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      End If
    End With
  End Sub

End Class

End Namespace
