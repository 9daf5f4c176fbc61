' Runs the Stocktake Items details screen. Initialise builds the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, each given this object so they share its
' state. ShowScreen then clears the cached data and grids and calls Refresh. Refresh decides
' whether controls and filters must be reloaded and whether the content panel is shown, and
' reloads only the grids of the selected tab. It then updates state, focus, tab counts and the
' filter panel. Errors in Initialise and Refresh become an abort-and-close request, which is
' reported through MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockTake.Details
    ''' <summary>
    ''' Acts as the hub for this screen's helper objects; they reach each other through the Friend
    ''' properties below rather than holding their own references.
    ''' </summary>
    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration


#Region " Member Variables "

        ''' <summary>
        ''' Each helper is created only once, on the first Initialise call, and is reused when the
        ''' screen is initialised again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region


#Region " Constructor / Destructor "

        ''' <summary>
        ''' IsFilterButtonClicked starts True, so once the filters are valid the content is shown on
        ''' the first Refresh without a click on the filter button.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsFilterButtonClicked = True
        End Sub

#End Region


#Region " Public Properties "

        Public Property IsInitialised As Boolean
        Public Property IsFilterButtonClicked As Boolean
        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult() As ICustomMethodResult

        ''' <summary>
        ''' Returned as Object, so calls made on it, such as ActiveControl and SelectNextControl,
        ''' are resolved at run time; this file allows that because it does not turn on Option
        ''' Strict.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

        ''' <summary>
        ''' The base class stores the fields as its own type; the cast assumes Initialise has
        ''' already placed a screen-specific Fields object there.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(Me._fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the control that has focus on the content panel is named exactly
        ''' "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

#End Region


#Region " Methods "

#Region " Screen Methods "

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            ' Resetting IsInitialised and clearing any earlier abort flag means a re-run of
            ' Initialise starts from a clean state, and the next Refresh reloads everything.
            Me.IsInitialised = False
            MyBase.ClearAbortAndClose()

            ScreenName = "StockTake.Details"
            ScreenTitle = "Stocktake Items"

            Try
                ' Fields must exist first, and BusinessLogic must exist before Controller, because
                ' the Controller constructor reads config.Fields and config.BusinessLogic to
                ' attach its event handlers.
                If Me._fields Is Nothing Then
                    Me._fields = New Fields(Me)
                End If

                If Me._customMethods Is Nothing Then
                    Me._customMethods = New CustomMethods(Me)
                End If

                If Me._dataBinder Is Nothing Then
                    Me._dataBinder = New DataBinder(Me)
                End If

                If Me._businessLogic Is Nothing Then
                    Me._businessLogic = New BusinessLogic(Me)
                End If

                ' The Nothing check also ensures the event handlers are attached only once, even
                ' if Initialise is called again.
                If Me._controller Is Nothing Then
                    Me._controller = New Controller(Me)
                End If

                If Me._view Is Nothing Then
                    Me._view = New View(Me)
                End If

                ' Custom code first
                Me._customMethods.Initialise()

                ' The default tab is selected after the custom code runs and before the View is
                ' initialised.
                Me.Fields.Tabs.SelectDefaultTab(True)

                ' Then main class code
                Me._view.Initialise()
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, which are passed on to the abort request.
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is passed whole with the fixed code 19 and no message text.
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' The critical-error report is raised from Finally, so it fires whether the abort
                ' was set by either Catch block or by earlier code.
                If MyBase.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each button, tab and filter control, so their
        ''' initial enabled or visible state follows the user's permissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                ' Main tab
                .ConfirmStockTakeButton.ControlPermissions.ApplyPermissionType()
                .DiscardStockTakeButton.ControlPermissions.ApplyPermissionType()
                .AddStockTakeItemButton.ControlPermissions.ApplyPermissionType()
                .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
                .ExportStocktakeItemReportButton.ControlPermissions.ApplyPermissionType()
                .ExportStocktakeItem_TotalsReportButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                ' StocktakeItem_Totals tab
                .StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()

                ' StocktakeItem_InvalidCorrection tab
                .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ApplyPermissionType()

                'Filter block
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .CountByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsNotEmptyLocationFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotAsPlannedFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Tab drawing suspended here is resumed at the end of the Refresh call below, once the
        ''' first load is complete.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while the caches and grids are cleared, so clearing does not
            ' set off the change handlers that the Controller attached.
            WFSV.IsSuppressEvents = True

            ' Clear caches
            SCREENDATA.CacheItem = Nothing
            FILTER_PANEL_DATA.StockLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CountByUID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Grid_DATA.ProductID_CACHEITEM = Nothing
            Grid_DATA.StockLocationID_CACHEITEM = Nothing

            ' Clear all the grids
            Me.Fields.Grid.Clear()
            StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
            Me.Fields.StocktakeItem_TotalsGrid.Clear()
            StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
            Me.Fields.StocktakeItem_InvalidCorrectionGrid.Clear()

            ' Events must be turned back on before Refresh, or the refresh and initial-value steps
            ' would run with handlers silenced.
            WFSV.IsSuppressEvents = False

            ' Load the screen data
            Me.Refresh()

            ' Set the initial values
            Me.DataBinder.SetControlInitialValues()

            ' Set last, so the Refresh above still treats the screen as uninitialised and reloads
            ' both controls and filters.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Controls reload unless the screen is initialised, not dirty and its data is
                ' valid. For example: initialised with no edits and valid data skips the reload,
                ' while the same screen with IsDirty True reloads.
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    Me._dataBinder.RefreshControls()
                End If

                ' Uses the same rule as above, but checks the filter panel data against the
                ' current Fields.
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    Me._dataBinder.RefreshMainFilters()
                End If

                'if the filters have not been populated yet, don't display any data.
                If Not Me._dataBinder.Filters_IsValid() Then
                    ' Invalid filters hide the content and return to the default tab, so no grid
                    ' is loaded from unfinished filter choices.
                    MyBase.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    'only show the screen content if the data has been initialised and filters applied.
                    'otherwise we are constantly refreshing the grids as we make selections
                    MyBase.IsContentShowing = Me.IsFilterButtonClicked
                End If

                Me.SetContentPanelVisibility(MyBase.IsContentShowing)

                ' The main tab is forced only on the first refresh, and only when the spawn
                ' parameters ask for it; a missing IsMainTab value counts as False.
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.IsMainTab.GetValueOrDefault Then
                    Me.Fields.Tabs.SelectTab("Main")
                End If

                ' Only the selected tab's grids are reloaded, and only while content is showing;
                ' the other tabs load when they are selected, through the TabChanged handler.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Main"
                        If MyBase.IsContentShowing Then
                            Me._businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        End If
                        ' Main tab permissions are refreshed even when the content is hidden, so
                        ' the buttons match the current state.
                        Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Programmatic, Nothing)

                    Case "StocktakeItem_Totals"
                        If MyBase.IsContentShowing Then
                            Me._businessLogic.RefreshGrids_StocktakeItem_TotalsTab(Nothing, Nothing)
                        End If

                    Case "StocktakeItem_InvalidCorrection"
                        If MyBase.IsContentShowing Then
                            Me._businessLogic.RefreshGrids_StocktakeItem_InvalidCorrectionTab(Nothing, Nothing)
                        End If

                End Select

                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                Me._businessLogic.RefreshState()
                Me.SelectInitialControl()

                Me._businessLogic.ApplyTabCount()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' With content showing and auto-collapse on, the filter panel collapses; in every
                ' other case it expands, and both calls receive the content-showing flag.
                If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
                End If

                ' Sits inside Try, so drawing is resumed only when the refresh finishes without an
                ' exception.
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                MyBase.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If MyBase.IsAbortAndClose Then
                    ' On abort, the dirty flag is cleared before permissions are refreshed and the
                    ' error is reported.
                    Me.DataBinder.IsDirty = False
                    Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Programmatic, Nothing)
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            'Determine the control the Configuration.vb wants to put focus on.
            'This is only currently used when the user clicks on a cell edit button on the grid
            If MyBase.InitialControl IsNot Nothing Then
                'focus on the control which the configuration wants the user   
                'to be before moving on.
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                Me.SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Moves focus among the tab-stop controls of the content panel, nested panels included,
        ''' and wraps around at either end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button and moves forward, so the first tab stop after it in
            ' the expanded filter panel gets focus, wrapping if needed.
            Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

                ' When the content panel is not docked, the call does nothing, and the collapse
                ' button's permission is also left as it was.
                If layoutPanel Is Nothing Then Exit Sub

                layoutPanel.Visible = isVisible

                ' The collapse button is hidden whenever the content is hidden, so the filter
                ' panel cannot be collapsed while it is the only thing on screen.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If
            End With
        End Sub

#End Region

#End Region

    End Class
End Namespace
