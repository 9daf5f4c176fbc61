' Runs the location list screen's lifecycle and owns its Fields, DataBinder, BusinessLogic,
' Controller and View objects. Initialise builds each collaborator once, and ShowScreen clears the
' cached filter and grid data, calls Refresh, then marks the screen initialised. Refresh decides
' whether the filters reload, shows the content panel only when the filters are valid and
' IsFilterButtonClicked is set, loads the grid when its tab is selected, and expands or collapses
' the filter panel to match. Failures in these steps go into the abort state and are reported as a
' critical screen error.
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Main.Data
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings


Namespace Location.List
Public Class Configuration
	Inherits Base.Configuration

    Private _view As View
	Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Stays False until the end of the first ShowScreen, so the first Refresh always reloads
    ''' filters and grid.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Defaults to True, so the first Refresh shows results as soon as the filters are valid.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True '2.6.3'

    Public Property SpawnParameters As SpawnParameters


    ''' <summary>
    ''' The content panel, typed as Object, so SelectNextControl and ActiveControl on it are
    ''' resolved late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
            Return CType(_fields, Fields)
        End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property


    Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)
        SpawnParameters = parameters
        ' Resetting here makes the following ShowScreen behave as a first load.
        IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "Location.List"
        ScreenTitle = "Depots"
        Try
			' Fields and BusinessLogic must exist before Controller, whose constructor subscribes
			' to their events; the Nothing guards keep existing objects on a repeat Initialise, so
			' handlers are not added twice.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            'BEFORE Selection Criteria
            Me.Fields.Tabs.SelectDefaultTab(selectFirstTab:=True)
            _view.Initialise()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(, , ex)
        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(configuration:=Me)
        End Try
    End Sub


    Public Overrides Sub ApplyInitialPermissions()

        With Fields


            'Init Permissions.
            .AddLocationButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .LocationTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With


    End Sub


    ''' <summary>
    ''' The IsSuppressEvents flag is raised only while the caches and grid are cleared, and is
    ''' lowered again before Refresh runs.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()
        Settings.WFSV.IsSuppressEvents = True

        '-- Create any items that need to be set before the Refresh() method is called

        FILTER_PANEL_DATA.LocationTypeID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        Settings.WFSV.IsSuppressEvents = False

        Refresh()

        ' Set only after Refresh, so that Refresh and RefreshGrids_GridTab both still treat this
        ' pass as the first load.
        IsInitialised = True

    End Sub


    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' Filters reload on the first load, when the binder is dirty, or when
            ' FILTER_PANEL_DATA is invalid; an initialised, clean, valid screen keeps its filter
            ' lists.
            If Not (IsInitialised AndAlso _dataBinder.IsDirty = False) OrElse FILTER_PANEL_DATA.IsValid(Fields) = False Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters always hide the content, whatever IsFilterButtonClicked holds.
            If _dataBinder.Filters_IsValid = False Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(selectFirstTab:=False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If


            SetContentPanelVisibility(IsContentShowing)

            ' Only the Grid tab loads data, and only while the content is showing.
            Select Case Fields.Tabs.SelectedTab

                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

            End Select

            '-- PAGE/CONTENT PANEL --'
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
            SelectInitialControl()

            ' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            '2.6.3'
            If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()


        Catch ex As ScreenDataException

            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(, , ex)

        Finally

            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

        End Try

    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Does nothing while Fields or its Tabs have not been created.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
        Else
            Fields.Tabs.SelectNext()
        End If

    End Sub


    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
        Else
            Fields.Tabs.SelectPrevious()
        End If

    End Sub

    ''' <summary>
    ''' Falls back to the first filter when the base class gives no InitialControl.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl Is Nothing Then
            SelectFirstFilter()
        Else
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub


    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Moves among tab stops, including nested controls, and wraps from the last control back
        ' to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


    Friend Sub SelectFirstFilter()
        ' Selects the next tab stop after the collapse button inside the expanded filter panel.
        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub


    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields

            Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

            ' Before the content panel is docked there is nothing to show or hide.
            If panel Is Nothing Then
                Exit Sub
            End If

            panel.Visible = isVisible

            ' The collapse button is enabled only while content is visible, so the filters cannot
            ' be collapsed over an empty screen.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With

    End Sub

End Class
End Namespace
