#Region "   Imports"

Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels

#End Region

Namespace ErrorLog.List
	''' <summary>
	''' Screen configuration for the error log list: logged errors filtered by type, number, user, version, dates and text.
	''' </summary>
	Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

#Region "   Members"

    ''' <summary>
    ''' The four collaborators are created in Initialise, and each one is built only while it is
    ''' still Nothing. A later Initialise call on the same Configuration therefore reuses the
    ''' existing instances rather than rebuilding them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "   Properties"

    ''' <summary>
    ''' Initialise resets this to False, and ShowScreen sets it to True only after its first
    ''' Refresh. While it is False, Refresh always reloads the filters and
    ''' DataBinder.RefreshMainFilters resets each filter to its default.
    ''' </summary>
    Public Property [IsInitialised] As Boolean = False
    ''' <summary>
    ''' Starts True, so the first Refresh with valid filters shows the content panel. Refresh copies
    ''' this value into IsContentShowing only while content is not already showing.
    ''' </summary>
    Public Property [IsFilterButtonClicked] As Boolean = True
    Public Property [SpawnParameters] As SpawnParameters

    ''' <summary>
    ''' Looks up the content panel on every read rather than caching it. SelectNextControl and
    ''' IsCancelButtonActive both go through this property.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property
    Friend ReadOnly Property [BusinessLogic] As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property
    Friend ReadOnly Property [DataBinder] As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property
    Friend ReadOnly Property [Fields] As Fields
      Get
        Return _fields
      End Get
    End Property
    Friend ReadOnly Property [IsCancelButtonActive] As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

#Region "   Initialise"

    ''' <summary>
    ''' The order of construction matters. Fields must exist before the others, and Controller reads
    ''' config.Fields and config.BusinessLogic to attach its handlers, so it has to come after both.
    ''' View is built last.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False

      ' Clears any earlier abort state, so the Finally block reports only a failure raised during
      ' this call.
      Me.ClearAbortAndClose()

      Me.ScreenName = "ErrorLog.List"
      Me.ScreenTitle = "Error Log"
      Try
        If (_fields Is Nothing) Then _fields = New Fields(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)

        Me.Fields.Tabs.SelectDefaultTab()

        _view.Initialise()
      Catch cscNothingFoundException As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException passes on its own error type, message, parameter text and user
        ' message. Any other exception is wrapped under the generic Exception error type.
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        ' Finally also runs on success, but it raises the critical error only when one of the
        ' catches has set the abort flag.
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ErrorTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ErrorNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .UserNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .WebUserNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .MajorVersionFilterTextBox.ControlPermissions.ApplyPermissionType()
            .MinorVersionFilterTextBox.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .IsErrorFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Events are suppressed while both cache items are cleared and the grid is emptied, so no
    ''' change handlers fire during the reset. IsInitialised is set only after Refresh, so that
    ''' first Refresh reloads the filters and applies their defaults.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()

      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Me.Refresh()

      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' Filters reload when the screen is not initialised, when the DataBinder is dirty, or when
        ' the error type cache is missing or expired. For example, with IsInitialised True,
        ' IsDirty False and a live cache, nothing reloads; if that cache has expired,
        ' FILTER_PANEL_DATA.IsValid returns False and the filters reload.
        If (Not ((Me.IsInitialised) AndAlso (Not Me.DataBinder.IsDirty))) OrElse (Not FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
          Me.DataBinder.RefreshMainFilters()
        End If

        ' If either date is out of range, the content is hidden whatever its earlier state.
        ' Otherwise content that is already showing stays shown.
        If (Not Me.DataBinder.Filters_IsValid()) Then
          MyBase.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
        ElseIf (Not MyBase.IsContentShowing) Then
          MyBase.IsContentShowing = Me.IsFilterButtonClicked
        End If
        Me.SetContentPanelVisibility(IsContentShowing)

        ' Grid is the only tab built in Fields, and its grid is queried only while content is
        ' showing.
        Select Case Me.Fields.Tabs.SelectedTab
          Case Is = "Grid"
            If MyBase.IsContentShowing Then Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End Select

        MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        Me.SelectInitialControl()

        If (RENNONOR.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

        ' The filter panel collapses only when content is showing and the auto-collapse setting is
        ' on; in every other case it expands.
        If (MyBase.IsContentShowing) AndAlso (WFSV.IsAutoCollapseFilterPanel) Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()
      Catch cscNothingFoundException As QUAVIRA.Common.Structures.ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Delegates to the View built in Initialise, so Initialise has to run first.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      Me.BusinessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The guards let this be called before Initialise has built Fields or its tab strip.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

    Public Overrides Sub SelectInitialControl()
      If (Not MyBase.InitialControl Is Nothing) Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        Me.SelectFirstFilter()
      End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Moves only between tab stops, searches nested containers, and wraps from the last control
      ' back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starts the search at the collapse button, so focus lands on the first tab stop after it in
      ' the expanded filter panel.
      MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' When the content panel is hidden, the collapse button is hidden too, so the filter panel
    ''' cannot be collapsed while there is nothing else to show.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Me.Fields
        Dim pnl = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        ' If the main form has no content layout panel, the method returns before changing
        ' anything, including the collapse button.
        If (pnl Is Nothing) Then Exit Sub
        pnl.Visible = isVisible
        If (isVisible) Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
      End With
    End Sub
#End Region

	End Class

End Namespace
