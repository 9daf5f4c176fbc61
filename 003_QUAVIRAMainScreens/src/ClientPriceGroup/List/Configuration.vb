' Holds the state and lifecycle of the client price group list screen: it creates and owns the
' Fields, DataBinder, BusinessLogic, Controller and View, and drives loading, refresh, content
' visibility and focus. Initialise must run first. It builds those parts in an order where
' Controller comes after BusinessLogic, because Controller wires events to BusinessLogic's
' methods. ShowScreen clears cached filter and grid data, calls Refresh, and only then sets
' IsInitialised, so later refreshes can reuse valid cached data. Refresh decides whether content
' is shown from filter validity and IsFilterButtonClicked.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Common

Namespace ClientPriceGroup.List

Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

#Region " REGION: Class / Module Level Variables "
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' False until the first ShowScreen finishes. While False, refreshes always reload data and
  ''' filter changes leave the applied flag and content panel alone.
  ''' </summary>
  Public Property [IsInitialised] As Boolean
  ''' <summary>
  ''' True when the current filter has been applied; Refresh shows content only when this and filter
  ''' validity both hold.
  ''' </summary>
  Public Property [IsFilterButtonClicked] As Boolean
  Public Property [SpawnParameters] As SpawnParameters
#End Region

#Region " REGION: Constructor "

  Public Sub New ()
    Me.IsInitialised = False
    ' Starting True lets the grid show on first display when the filters are valid, without
    ' pressing Filter.
    Me.IsFilterButtonClicked = True
  End Sub

#End Region

#Region " REGION: Properties "

  'This should be used to navigate the form and so should be used before Fields
  Friend ReadOnly Property Screen () As Object
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById (CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
  ''' Shadows the base Fields to expose this screen's typed Fields by casting the base _fields.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return CType (_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True when the focused control in the content panel is named CancelButton.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

#End Region

#Region " REGION: Methods "
  ''' <summary>
  ''' Resets the flags and the abort state, then creates each part only if it doesn't exist yet, so
  ''' a repeated call reuses the same objects.
  ''' </summary>
  Public Overrides Sub Initialise (spawnParameters As ISpawnParameters)
    Me.SpawnParameters = CType (spawnParameters, SpawnParameters)
    Me.IsInitialised = False
    Me.ClearAbortAndClose ()
    Me.ScreenName = "ClientPriceGroup.List"
    Me.ScreenTitle = "Exception Groups"

    Try
      If Me._fields Is Nothing Then Me._fields = New Fields (Me)
      If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder (Me)
      If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic (Me)
      ' Controller's constructor binds handlers to the BusinessLogic instance and to Fields, so
      ' both must already exist.
      If Me._controller Is Nothing Then Me._controller = New Controller (Me)

      If Me._view Is Nothing Then Me._view = New View (Me)

      Me.Fields.Tabs.SelectDefaultTab ()
      Me._view.Initialise ()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose (ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose (ex:=ex)

    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError (cfg:=Me)
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions ()
    With Me.Fields
      .AddClientPriceGroupButton.ControlPermissions.ApplyPermissionType ()
      .GridTab.ControlPermissions.ApplyPermissionType ()
      .ClientPriceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType ()
      .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType ()

    End With
  End Sub

  ''' <summary>
  ''' Events are suppressed while the cached filter and grid data are cleared and the grid is
  ''' emptied, so the clearing does not fire filter handlers.
  ''' </summary>
  Public Overrides Sub ShowScreen ()
    Me.Fields.Tabs.SuspendDrawing ()
    WFSV.IsSuppressEvents = True

    FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing
    Grid_DATA.ChildCacheItem = Nothing

    Me.Fields.Grid.Clear ()

    WFSV.IsSuppressEvents = False

    Me.Refresh ()
    ' Set after Refresh so that the first refresh reloads the filters and the grid whatever their
    ' dirty state.
    Me.IsInitialised = True
  End Sub

  Public Overloads Overrides Sub Refresh ()
    Try
      Me.Fields.Tabs.SuspendDrawing ()

      ' Filters are reloaded unless the screen is initialised, the binder is clean and the cached
      ' filter data is valid.
      If Not (Me.IsInitialised AndAlso
              Not Me._dataBinder.IsDirty) OrElse
         Not FILTER_PANEL_DATA.IsValid (CType (Me.Fields, Fields)) Then

        Me._dataBinder.RefreshMainFilters ()
      End If

      ' Invalid filters force the content hidden and the default tab selected. Valid filters show
      ' content only if the filter was applied; for example, after Clear sets
      ' IsFilterButtonClicked to False, the content stays hidden even though the filters are
      ' valid.
      If Me._dataBinder.Filters_IsValid = False Then
        Me.IsContentShowing = False
        Me.Fields.Tabs.SelectDefaultTab (False)
      Else
        Me.IsContentShowing = Me.IsFilterButtonClicked
      End If

      Me.SetContentPanelVisibility (isVisible:=Me.IsContentShowing)

      ' The grid is loaded only when the Grid tab is selected and content is showing.
      Select Case Me.Fields.Tabs.SelectedTab
        Case "Grid"
          If IsContentShowing Then Me._businessLogic.RefreshGrids_GridTab (Nothing, Nothing)
      End Select

      Me.ScreenWindow.ScreenPanel.FindPanelById (
          CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars ()

      Me.SelectInitialControl ()

      If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems ()

      ' The filter panel collapses only when content is showing and auto-collapse is enabled;
      ' otherwise it is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(isContentShowing:=IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(isContentShowing:=IsContentShowing)
      End If

      Me.Fields.Tabs.ResumeDrawing ()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose (ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose (ex:=ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError (cfg:=Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView () As LayoutPanel
    Return Me._view.CreateScreen ()
  End Function

  Public Overrides Sub KeyDown (key As System.Windows.Forms.KeyEventArgs)
    Me._businessLogic.KeyDown (key)
  End Sub

  Public Overrides Sub SelectNext ()
    If Not Me.Fields Is Nothing AndAlso
          Not Me.Fields.Tabs Is Nothing Then

      Me.Fields.Tabs.SelectNext ()
    End If
  End Sub

  Public Overrides Sub SelectPrevious ()
    If Not Me.Fields Is Nothing AndAlso
          Not Me.Fields.Tabs Is Nothing Then

      Me.Fields.Tabs.SelectPrevious ()
    End If
  End Sub

  ''' <summary>
  ''' Focuses the screen's initial control if one is set, otherwise the first filter.
  ''' </summary>
  Public Overrides Sub SelectInitialControl ()
    If Not Me.InitialControl Is Nothing Then
      Me.InitialControl.Focus ()
      Me.InitialControl.Select ()
    Else
      SelectFirstFilter ()
    End If
  End Sub

  Friend Sub SelectNextControl (currentControl As Control, Optional ByVal isForward As Boolean = True)
    Me.Screen.SelectNextControl (ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  ''' <summary>
  ''' Starts from the collapse button in the expanded filter panel and moves forward to the next tab
  ''' stop, wrapping if needed, so focus lands on the first filter input after that button.
  ''' </summary>
  Friend Sub SelectFirstFilter ()
    CType (Me.ScreenWindow.ScreenPanel.FindPanelById (
        CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl (
            ctl:=Me.Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  ''' <summary>
  ''' Shows or hides the content panel taken from the main form's dock, and returns if that panel is
  ''' not found. The collapse button is Full only while content is visible, and read-only otherwise.
  ''' </summary>
  Friend Sub SetContentPanelVisibility (isVisible As Boolean)

    With Me.Fields
      Dim contentPanel = CType (App.MainForm.ScreenDock.GetLayoutPanel (
          CloudStreet.WinForms.Constants.View.CONTENT_PANEL), LayoutPanel)
      If contentPanel Is Nothing Then Exit Sub
      CType (contentPanel, Control).Visible = isVisible

      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Only
      End If

    End With
  End Sub

#End Region


End Class
End Namespace
