' Holds the state and life cycle of the delivery-method list screen. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View once each, in that order, and the Controller's
' constructor reads Fields and BusinessLogic. ShowScreen clears the grid and calls Refresh.
' Refresh reloads filters when needed, decides content visibility from filter validity and
' IsFilterButtonClicked, refreshes the Grid tab and expands or collapses the filter panel.
' Failures go through SetAbortAndClose, then ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Utilities
Imports QUAVIRA.Common.Helpers
Imports S = QUAVIRA.Common.Structures
Imports MF = QUAVIRA.Main.MainForm

Namespace DeliveryMethod.List

  Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
      MyBase.New()
      IsInitialised = False
      ' Starting True means the first Refresh shows the results as soon as the filters are valid,
      ' without Filter being pressed.
      IsFilterButtonClicked = True
    End Sub

#Region "Configuration Properties"
    Public Property IsInitialised As Boolean
    Public Property IsFilterButtonClicked As Boolean
    Public Overloads Property SpawnParameters As SpawnParameters
#End Region

#Region "Configuration Objects"
    Friend ReadOnly Property Screen
      Get
        ' Returns the content panel; SelectNextControl and IsCancelButtonActive search it.
        Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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
    ''' <summary>
    ''' Shadows the base member so callers get this screen's Fields type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property
#End Region

#Region "Other Properties"
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property
#End Region

#Region "Initialise Methods"
    Public Overrides Sub Initialise(parameters As ISpawnParameters)
      Me.SpawnParameters = parameters
      ' Reset so that the next ShowScreen's Refresh reloads the filters and the grid; ShowScreen
      ' sets it True again afterwards.
      Me.IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "DeliveryMethod.List"
      ScreenTitle = "Delivery Methods"
      Try
        ' Each object is created only when missing, so re-initialising reuses them and the
        ' Controller does not add its handlers twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()
      Catch ex As S.ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then MF.ScreenCriticalError(Me, Nothing)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddDeliveryMethodButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
#End Region

#Region "Life Cycle Methods"
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while the grid is cleared, so clearing does not run handlers against
      ' a half-built screen.
      WFSV.IsSuppressEvents = True
      Grid_DATA.CacheItem = Nothing
      ' This makes sure that the grid column ordering is correct.
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False
      Refresh()
      IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Filters reload on first show, when the binder is dirty or when FILTER_PANEL_DATA no
        ' longer matches the fields.
        If Not IsInitialised OrElse (_dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields)) Then
          ' First we refresh all the Filters 
          _dataBinder.RefreshMainFilters()
        End If
        ' Invalid filters hide the content and return to the default tab, whatever
        ' IsFilterButtonClicked says.
        If Not _dataBinder.Filters_IsValid Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          ' if the filter button is clicked show the content panel.
          IsContentShowing = IsFilterButtonClicked
        End If
        SetContentPanelVisibility(IsContentShowing)
        ' This handles which tab is currently selected.
        Select Case Fields.Tabs.SelectedTab
          ' Only the Grid tab has content to refresh, and only while that content is visible.
          Case "Grid"
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End Select
        ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL, Nothing).ResetScrollbars()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MF.RefreshMenuItems()
        ' The panel collapses only when results are showing and auto-collapse is enabled;
        ' otherwise it is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If
        Fields.Tabs.ResumeDrawing()
      Catch ex As S.ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then MF.ScreenCriticalError(Me, Nothing)
      End Try
    End Sub
#End Region

#Region "View Methods"

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region "Key Down"
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Tab Navigation"
    Public Overrides Sub SelectNext()
      ' Guards against tab navigation before Initialise has created Fields and Tabs.
      If Fields Is Nothing Then Return
      If Fields.Tabs Is Nothing Then Return
      Fields.Tabs.SelectNext()
    End Sub
    Public Overrides Sub SelectPrevious()
      If Fields Is Nothing Then Return
      If Fields.Tabs Is Nothing Then Return
      Fields.Tabs.SelectPrevious()
    End Sub
#End Region

#Region "Select Initial Control Methods"
    Public Overrides Sub SelectInitialControl()
      ' A control chosen as InitialControl takes focus; otherwise the first filter does.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub
#End Region

#Region "Control Navigation"
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
      ' Moves among tab-stop controls only, searches nested containers and wraps past the last
      ' control.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstFilter()
      ' The search starts at the collapse button, so focus goes to the first tab-stop control
      ' after it in the expanded filter panel.
      ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub
#End Region

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        Dim ContentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)
        ' If the content panel is not in the dock, neither its visibility nor the collapse button
        ' changes.
        If ContentPanel Is Nothing Then Return
        ContentPanel.Visible = isVisible
        ' The collapse button is enabled only while the content is visible.
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If
      End With
    End Sub

  End Class

End Namespace
