' Holds the state of the client stock movement history screen and drives its lifecycle. Initialise
' builds the Fields, DataBinder, BusinessLogic, Controller and View once. ShowScreen clears cached
' data and performs the first Refresh, and Refresh reloads only what is stale and decides whether
' the content panel is shown. IsInitialised stays False until the end of ShowScreen, so the first
' Refresh reloads everything while later ones can skip clean, valid data. Content visibility
' follows the validity of the filters and the IsFilterButtonClicked flag, which BusinessLogic sets
' and clears.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Events
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.Structures

Namespace ClientStock.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' These helpers are created only when missing, so repeated Initialise calls reuse them along
    ''' with the handlers wired by Controller.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


    'CUSTOM CONFIGURATION VARIABLES AND PROPERTIES
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Starts True, so a screen opened with valid filters shows its content on the first Refresh
    ''' without pressing Filter.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Returned as Object, so ActiveControl and SelectNextControl on it are resolved late-bound at
    ''' run time.
    ''' </summary>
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
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False

        ClearAbortAndClose()

        ScreenName = "ClientStock.Details"
        ScreenTitle = "Client Stock Movement History"

        Try
            ' Order matters here. Controller's constructor attaches handlers through Fields and
            ' BusinessLogic, so both must exist before it, and the View is built last.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex)

        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
    Public Overrides Sub ApplyInitialPermissions()
        With Fields

            .MainTab.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub
    ''' <summary>
    ''' Drawing is suspended here and resumed at the end of Refresh. The screen, filter and grid
    ''' cache items are cleared, and the grid emptied, while WFSV.IsSuppressEvents is set.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False, so this Refresh reloads controls and filters
        ' unconditionally; the flag is set only after it.
        Refresh()

        DataBinder.SetControlInitialValues()

        IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Reloads controls unless the screen is initialised, the binder is clean and
            ' SCREENDATA is valid. For example, initialised, clean and valid skips the reload,
            ' while any one of these failing causes a reload.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            ' The filters follow the same rule, checked against FILTER_PANEL_DATA for these
            ' Fields.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters always hide the content and reset to the default tab. Valid filters
            ' show it only if IsFilterButtonClicked is set.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the Main tab has a grid to refresh, and only when the content is visible.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End Select

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            SelectInitialControl()

            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
            ' The filter panel collapses automatically only when content is showing and
            ' WFSV.IsAutoCollapseFilterPanel is set; otherwise it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex)

        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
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
    ''' Without an initial control, focus falls back to the first filter.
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
        ' Searches forward from the collapse button for the next tab stop, including nested
        ' controls and wrapping, which lands on the first filter.
        CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Does nothing if the content panel is not in the screen dock. The collapse button is
    ''' available only while the content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields

            Dim screenPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            If screenPanel Is Nothing Then Exit Sub

            screenPanel.Visible = isVisible

            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If

        End With
    End Sub

End Class
End Namespace
