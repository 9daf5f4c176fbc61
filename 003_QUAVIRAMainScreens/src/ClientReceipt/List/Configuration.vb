' Drives the client receipts/refunds list screen. Initialise creates the fields, data binder,
' business logic, controller and view, then ShowScreen clears cached filter items and the grid and
' calls Refresh. Refresh reloads the main filters when needed and decides whether the content
' panel shows, from filter validity and IsFilterButtonClicked. It then refreshes the grid on the
' Grid tab and expands or collapses the filter panel. IsInitialised stays False until ShowScreen
' finishes, so the first Refresh takes the reset path. Errors in Initialise and Refresh set the
' abort-and-close state and report a critical screen error.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Base.ScreenWindows
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientReceipt.List
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration
    ''' <summary>
    ''' Each collaborator is built once in Initialise with this configuration and kept when
    ''' Initialise runs again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set to False by Initialise and to True only at the end of ShowScreen; Refresh reads it to
    ''' decide whether to reset super filters and reload filters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' When the filters are valid, this value alone decides whether Refresh shows the content
    ''' panel.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Has no As clause, so it returns Object and members such as ActiveControl are resolved
    ''' late-bound; the content panel is looked up on every access.
    ''' </summary>
    Friend ReadOnly Property Screen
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
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        ' Cleared here so the next Refresh treats the screen as freshly opened.
        Me.IsInitialised = False

        ' Clears any earlier abort state so the Finally block reports only failures from this run.
        ClearAbortAndClose()
        ScreenName = "ClientReceipt.List"
        ScreenTitle = "Client Receipts/Refunds"

        Try
            ' The Nothing checks keep existing instances on re-initialisation; Fields is created
            ' first and is used by the steps that follow.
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
            ' Any other exception aborts the screen with the exception attached, using a fixed
            ' error type.
            SetAbortAndClose(19, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .AddClientReceiptButton.ControlPermissions.ApplyPermissionType()
            .AddClientPaymentButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .PaymentMethodIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .VoucherNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .IsWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while cached items and grid rows are cleared, so handlers do not
        ' react to the reset.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()

        ' Set after Refresh, so the Refresh made from ShowScreen still runs the uninitialised
        ' path.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            Fields.Tabs.SuspendDrawing()

            If Not IsInitialised Then
                BusinessLogic.ResetSuperFilterValues()
            End If

            ' Reloads when not initialised, when the binder is dirty, or when the filter panel
            ' data is invalid; for example, IsInitialised True, IsDirty False and valid filters
            ' skip the reload.
            If Not (IsInitialised AndAlso Not DataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters always hide content and return to the default tab.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)

            Else
                IsContentShowing = IsFilterButtonClicked

            End If

            SetContentPanelVisibility(IsContentShowing)

            ' The grid is refreshed only when the Grid tab is selected and content is showing.
            Select Case Fields.Tabs.SelectedTab

                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' Collapses only when content is showing and auto-collapse is on; otherwise the panel
            ' is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Guards calls made before Initialise has created Fields.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' A set InitialControl takes focus; otherwise focus goes to the first filter.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves among tab-stop controls inside nested containers, wrapping past the last control
        ' to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts the search from the collapse button, so focus lands on the next tab-stop control
        ' after it in the expanded filter panel.
        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Fields

            Dim layoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            ' With no content layout panel docked, both the visibility and the collapse button
            ' permission are left unchanged.
            If layoutPanel Is Nothing Then Exit Sub

            layoutPanel.Visible = isVisible

            ' Enabled while content is visible; otherwise disabled, so the filter panel cannot be
            ' collapsed while no content is shown.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With

    End Sub

End Class
End Namespace
