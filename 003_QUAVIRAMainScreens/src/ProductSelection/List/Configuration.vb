' Drives the product selection list screen's lifecycle and holds the state its helper classes
' share. Initialise builds the Fields, DataBinder, BusinessLogic, Controller and View once each,
' in that order. Controller must come after Fields and BusinessLogic because it subscribes one to
' the other. ShowScreen clears the grid with events suppressed, runs Refresh, then sets
' IsInitialised. Refresh uses filter validity and IsFilterButtonClicked to decide whether the
' content panel shows and the Main tab grid reloads.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Helpers.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Functions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace ProductSelection.List
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller


  ''' <summary>
  ''' Starts uninitialised with the filter counted as applied, so the first Refresh shows content as
  ''' soon as the filters are valid.
  ''' </summary>
  Public Sub New()
    IsInitialised = False
    IsFilterButtonClicked = True
  End Sub

  ''' <summary>
  ''' Stays False until ShowScreen's first Refresh returns. While False, Refresh reloads filters
  ''' regardless of dirtiness, and filter-change handlers leave content visibility alone.
  ''' </summary>
  Public Property IsInitialised As Boolean

  ''' <summary>
  ''' Set by the filter button and Enter key; cleared by filter edits and Clear. Content shows only
  ''' when this is True and the filters are valid.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean

  Public Property SpawnParameters As SpawnParameters

  Friend ReadOnly Property Screen As Object
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
  ''' Shadows the base Fields, casting the base _fields to this screen's Fields type.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property


  ''' <summary>
  ''' Compares the focused control's name inside the content panel; Screen.ActiveControl must not be
  ''' Nothing.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

  ''' <summary>
  ''' Resets IsInitialised and the abort flag on every call. Helpers are created only when missing,
  ''' so a repeated Initialise keeps the existing instances and their event subscriptions.
  ''' </summary>
  Public Overrides Sub Initialise(parameters As ISpawnParameters)
    SpawnParameters = CType(parameters, SpawnParameters)
    IsInitialised = False : ClearAbortAndClose()
    ScreenName = "ProductSelection.List"
    ScreenTitle = "Product Selections"
    Try
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If
      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If
      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New View(Me)
      End If

      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()
    Catch issue As ScreenDataException
      SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub


  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
      .MainTab.ControlPermissions.ApplyPermissionType()
      .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType() : .ChildProductIDFilterSelector.ControlPermissions.ApplyPermissionType() : .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Events are suppressed only while the grid is cleared, so clearing does not fire change
  ''' handlers. IsInitialised becomes True only after Refresh, which forces that first Refresh to
  ''' reload filters and grid.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()
    WFSV.IsSuppressEvents = True
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()

      ' Filter data is rebuilt before the first show, when the binder is dirty, or when
      ' FILTER_PANEL_DATA no longer matches the fields.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters always hide content and return to the default tab. Valid filters show
      ' content only if applied: valid filters after an edit, with IsFilterButtonClicked False,
      ' stay hidden.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' Only the Main tab has grid data to refresh.
      Select Case Fields.Tabs.SelectedTab

        Case "Main"
          If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

      End Select

      ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      SelectInitialControl()

      ' When RENNONOR.IsRefreshMenuCount is set, the main form's menu items are rebuilt as well.
      If RENNONOR.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

      ' The filter panel collapses automatically only when content is showing and the
      ' auto-collapse setting is on; otherwise it is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()

    Catch issue As ScreenDataException
      ' Any failure in Refresh is recorded the same way as in the BusinessLogic handlers and
      ' reported in Finally.
      SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub


  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function


  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)

  End Sub

  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectNext()
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectPrevious()
    End If
  End Sub

  ''' <summary>
  ''' An explicitly set InitialControl takes focus; otherwise focus goes to the first filter.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      Me.SelectFirstFilter()
    End If
  End Sub

  ''' <summary>
  ''' Tab order is followed among tab-stop controls, nested ones included, wrapping past the last
  ''' control.
  ''' </summary>
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub


  ''' <summary>
  ''' Focus lands on the first tab-stop control after the collapse button within the expanded filter
  ''' panel.
  ''' </summary>
  Friend Sub SelectFirstFilter()
    CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(
      Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub


  ''' <summary>
  ''' Does nothing when no content panel is docked. The collapse button is Active only while content
  ''' is visible.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(isVisible As Boolean)
    With Fields
      ' set the visibility of the content panel
      Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      If contentPanel Is Nothing Then Exit Sub
      contentPanel.Visible = isVisible
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Off
      End If
    End With
  End Sub


End Class

''' <summary>
''' Subscribes each screen control event to its BusinessLogic handler. Pressing Enter in the search
''' text box or child selector runs FilterButton_Click, the same as the filter button.
''' </summary>
Public Class Controller
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.AddProductSelectionButton.Click, AddressOf .BusinessLogic.ADDPRODUCTSELECTIONBUTTON_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.ChildProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ChildProductIDFilterSelector_TextChanged
      AddHandler .Fields.ChildProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ChildProductIDFilterSelector_Button_Click
      AddHandler .Fields.ChildProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
    End With
  End Sub

End Class
End Namespace
