' Builds and drives the geo-tree details screen for the surrounding window framework. Initialise
' creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, and
' hands each one this instance, so they all reach one another through it. ShowScreen clears the
' cached filter items and the grid, then calls Refresh. Refresh re-binds controls and filters when
' needed, decides from the filters whether content is shown, loads the main tab grid, runs the
' custom post-refresh hook and sets the filter panel's collapsed state. Failures in Initialise and
' Refresh are recorded with SetAbortAndClose and reported through MainForm.ScreenCriticalError.
Imports System.Windows.Forms
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace Region.Details
    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper is created once, on the first Initialise, and is kept for later calls.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' IsFilterButtonClicked starts True, so the first Refresh shows content as soon as the
        ''' filters are valid.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsFilterButtonClicked = True
        End Sub

        Public Property IsInitialised As Boolean
        Public Property IsFilterButtonClicked As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

#Region "Objects"

        ''' <summary>
        ''' The return type is Object, so ActiveControl and SelectNextControl are resolved at run
        ''' time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(Me._fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' This is True only when the focused control in the content panel is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

#End Region 'Objects

        ''' <summary>
        ''' Runs before GetScreenView, which needs the View created here.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Clears the abort state left by an earlier run, so the Finally block below reports
            ' only failures from this run.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            Me.ScreenName = "Region.Details"
            Me.ScreenTitle = "Geo Tree"

            Try

                ' The Nothing checks let Initialise run again without replacing helpers. Because
                ' the Controller is built only once, its event handlers are not added twice.
                ' Fields and BusinessLogic must exist before the Controller, because its
                ' constructor subscribes BusinessLogic handlers to Fields controls.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)
                If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' CustomMethods is initialised before the View, so its setup is in place when the
                ' view initialises.
                Me._customMethods.Initialise()

                'Tabs/Vertical Table controls through several rows so hide tabs before process
                Me.Fields.Tabs.SelectDefaultTab()

                Me._view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own error type, parameter text and user
                ' message. Any other exception is recorded as a generic ErrorTypes.Exception.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                ' The Finally block reports the screen as critical whenever any step above set the
                ' abort flag.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Each listed button, the main tab and each filter control applies its own permission
        ''' type.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                'Buttons
                .AddRegionButton.ControlPermissions.ApplyPermissionType()
                .EditNavigateBackButton.ControlPermissions.ApplyPermissionType()

                'Grids 
                .MainTab.ControlPermissions.ApplyPermissionType()

                'Filters
                .ContinentRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CountryRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .RegionRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SubRegionRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Events are suppressed while the caches and grid are cleared, so the filter and grid
        ''' handlers do not fire on the reset.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            ' With the cached filter items cleared, the filter lookups are rebuilt on the next
            ' Refresh.
            FILTER_PANEL_DATA.ContinentRegionID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CountryRegionID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.RegionRegionID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM = Nothing


            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()


            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so Refresh runs both RefreshControls and
            ' RefreshMainFilters before the initial values are set.
            Me.Refresh()
            Me.DataBinder.SetControlInitialValues()

            ' From now on, Refresh re-binds controls only when the DataBinder is dirty.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Me.Fields.Tabs.SuspendDrawing()

                ' For example, if IsInitialised is True and IsDirty is False, the controls keep
                ' their bindings. The filters are then reloaded only when
                ' FILTER_PANEL_DATA.IsValid fails.
                If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty Then Me._dataBinder.RefreshControls()

                'Refresh control lookup - need to put here in case labels changed (translation change/enterprise started/ended.)
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then Me._dataBinder.RefreshMainFilters()

                'Check filters are valid before re-setting isContentShowing
                If Not Me._dataBinder.Filters_IsValid Then
                    ' Invalid filters hide the content and return the tabs to the default tab,
                    ' whatever IsFilterButtonClicked holds.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' Valid filters show content only once the filter button flag is set.
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                Me.SetContentPanelVisibility(Me.IsContentShowing)

                ' Only the main tab loads data here; any other selected tab falls through without
                ' work.
                Select Case Me.Fields.Tabs.SelectedTab

                    Case CloudStreet.WinForms.Screens.Common.Constants.Tab.MAIN
                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' A ScreenDataException from the hook is thrown into the Catch below, which aborts
                ' the screen. A plain message is shown in an OK box, and the refresh continues.
                Me.CustomMethodResult = Me._customMethods.PostRefresh()
                If Me.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(Me.CustomMethodResult)
                If Me.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage)

                ' The state is recomputed after the grid is loaded, so it reflects the new rows.
                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                'AutoCollapse Filter Panel
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Before Initialise creates Fields, tab navigation does nothing.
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
            ' Focus falls back to the first filter when no initial control is set.
            If Not Me.InitialControl Is Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' The search wraps from the last tab stop back to the first and includes controls
            ' nested in child containers.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Focus moves forward from the collapse button to the next tab stop in the expanded
            ' filter panel.
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(DirectCast(Me.Fields.FilterPanelCollapseButton, Control), True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                ' If the content panel is not docked, neither its visibility nor the collapse
                ' button's permission changes.
                If layoutPanel Is Nothing Then Exit Sub

                CType(layoutPanel, Control).Visible = isVisible

                If isVisible Then
                    ' The collapse button is shown only while the content panel is visible.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If
            End With

        End Sub

    End Class

End Namespace
