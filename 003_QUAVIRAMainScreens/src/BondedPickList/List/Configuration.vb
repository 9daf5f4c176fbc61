Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Panels

Namespace BondedPickList.List
  ''' <summary>
  ''' Screen configuration for the bonded pick list list screen. It creates Fields, DataBinder,
  ''' BusinessLogic, Controller and View once and reuses them. Refresh is the central step: it
  ''' decides whether to reload filters, whether to show content, and which grid to refresh.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Defaults to True, so the first Refresh with valid filters shows the content without a Filter
    ''' click.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True

    ''' <summary>
    ''' Resolved on every access by looking up the CONTENT_PANEL id. Because it is typed as Object,
    ''' the calls made on it below (ActiveControl, SelectNextControl) are late-bound.
    ''' </summary>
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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control in the content panel has the exact name "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Resets IsInitialised and the abort state before any step that can fail. Collaborators are
    ''' created only when missing, so a repeated Initialise reuses the existing instances. A
    ''' ScreenDataException passes its error type, message and texts to SetAbortAndClose; any other
    ''' exception is passed whole. The Finally block reports a critical error whenever the screen
    ''' ends up flagged to abort.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
      IsInitialised = False
      ClearAbortAndClose()

      ScreenName = "BondedPickList.List"
      ScreenTitle = "Bonded Stock Pick Lists"

      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each filter, tab, button and grid control listed here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .FilterPanelExpandedFilterLabel.ControlPermissions.ApplyPermissionType()
        .FilterPanelCollapsedFilterLabel.ControlPermissions.ApplyPermissionType()
        .FilterPanelCollapseButton.ControlPermissions.ApplyPermissionType()
        .FilterPanelExpandButton.ControlPermissions.ApplyPermissionType()
        .FilterPanelFilterButton.ControlPermissions.ApplyPermissionType()
        .FilterPanelClearButton.ControlPermissions.ApplyPermissionType()
        .Filter_ValidationLabel.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .AddBondedPickListButton.ControlPermissions.ApplyPermissionType()
        .BondedPickListRefFilterTextBox.ControlPermissions.ApplyPermissionType()
        .BondedPickListRefFilterTextBox_Label.ControlPermissions.ApplyPermissionType()
        .BondedPickListTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .BondedPickListTypeIDFilterComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterSelector_Label.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterSelector_Button.ControlPermissions.ApplyPermissionType()
        .FromLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FromLocationIDFilterComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ToLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ToLocationIDFilterComboBox_Label.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .IsUnconfirmedFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsUnconfirmedFilterCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Clears the filter and grid cache items and empties the grid while event suppression is on,
    ''' so these resets do not trigger event handlers. With the cache items cleared, and
    ''' IsInitialised still False from Initialise, the following Refresh reloads the main filters.
    ''' IsInitialised is set True only after that first Refresh.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.BondedPickListTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FromLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ToLocationID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Refresh()

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Filters are reloaded when the screen is not yet initialised, when the DataBinder is
        ' dirty, or when the filter cache check fails. For example, if the screen is initialised
        ' and clean but a filter cache item has expired, IsValid returns False and the filters
        ' reload.
        If Not (IsInitialised AndAlso Not DataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          DataBinder.RefreshMainFilters()
        End If
        ' Invalid filters always hide the content and switch back to the default tab. Valid
        ' filters show content only if it is already showing or IsFilterButtonClicked is True.
        If Not DataBinder.Filters_IsValid() Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        ElseIf Not IsContentShowing Then
          IsContentShowing = IsFilterButtonClicked
        End If
        SetContentPanelVisibility(IsContentShowing)
        ' Only the "Grid" tab triggers a data refresh, and only while content is showing, so
        ' hidden content is never queried.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End Select
        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        ' The filter panel collapses only when content is visible and the auto-collapse setting is
        ' on. In every other case it is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If
        Fields.Tabs.ResumeDrawing()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Focus goes to InitialControl when one is set. Otherwise it falls back to the first filter
    ''' control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
      ' Moves among tab-stop controls inside the content panel, including nested ones. With wrap
      ' on, moving past the last control returns to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the panel itself selects its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starts from the collapse button, so focus lands on the first tab-stop control after it in
      ' the expanded filter panel.
      ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Looks up the content panel on the main form's screen dock. If it is not found, nothing
    ''' changes, including the collapse button's permission.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      Dim pnl = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      If pnl Is Nothing Then Exit Sub
      pnl.Visible = isVisible
      ' The collapse button is hidden whenever content is hidden, so the filter panel cannot be
      ' collapsed while there is no content to show.
      Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = If(isVisible, PermissionType.Edit, PermissionType.Hidden)
    End Sub

  End Class
End Namespace
