' Builds and drives a sales order list screen made of a filter panel and a content panel with a
' Grid tab. Initialise creates the fields, custom methods, data binder, business logic, controller
' and view, each given this configuration, and turns any error into an abort-and-close state
' reported to the main form. ShowScreen clears the cached filter lookups and the grid, then calls
' Refresh while IsInitialised is still False, so the first refresh resets and reloads the filters.
' Refresh decides from filter validity and IsFilterButtonClicked whether content shows, then
' updates the grid, state, focus and filter panel. The State structure carries a single
' HasNoGridData flag.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet
Imports CloudStreet.Util

Namespace SalesOrder.List

    Public Class Configuration
        Inherits WinForms.Base.Configuration


        ''' <summary>
        ''' Each collaborator is created at most once by Initialise and kept when Initialise runs
        ''' again; the business logic, data binder, custom methods and fields are reached through
        ''' the Friend properties below.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Private _customMethods As CustomMethods


        ''' <summary>
        ''' Stays False through Initialise and the first Refresh, and is set True only at the end of
        ''' ShowScreen; Refresh reads it to reset the super filters and to force a filter reload on
        ''' that first pass.
        ''' </summary>
        Public Property IsInitialised() As Boolean = False
        ''' <summary>
        ''' When the filters are valid, Refresh shows content only if this is True; because it
        ''' starts True, valid filters show the content straight away.
        ''' </summary>
        Public Property IsFilterButtonClicked() As Boolean = True
        Public Property SpawnParameters() As SpawnParameters

        ''' <summary>
        ''' The custom method result.
        ''' </summary>
        Friend Property CustomMethodResult() As ICustomMethodResult

        ''' <summary>
        ''' Looked up again on every access by the content panel id; typed as Object, so
        ''' ActiveControl and SelectNextControl are late-bound calls.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                Return Me._fields
            End Get
        End Property


        ''' <summary>
        ''' Returns TRUE if the cancel button is active.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the focused control in the content panel has the exact name
                ' "CancelButton".
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' The abort state is cleared before building, so a failure from an earlier run does
            ' not mark this run as failed.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()


            ScreenName = "SalesOrder.List"
            ScreenTitle = "Sales Orders"

            Try

                ' Creation order is fields, custom methods, data binder, business logic,
                ' controller, view; an instance that already exists is reused.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)

                ' create custom methods
                If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)

                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' initialise the custom methods
                Me._customMethods.Initialise()

                ' The default tab is chosen before the view is initialised.
                Fields.Tabs.SelectDefaultTab(True)

                ' initialise the view
                Me._view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its error type, message, parameter text and user
                ' message through; any other exception is recorded as a generic Exception with the
                ' exception object.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' The main form is told of a critical error only when the abort flag is set.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Every button, the grid tab and every filter control is listed by hand, so a new filter
        ''' control gets its permission type applied only once it is added here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .AddSalesOrder_GenerateButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .WooCommerceNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .ClientPORefFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterSaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .OrderToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SaleByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterOrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .PaymentMethodIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DispatchToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .IsTilburyDispatchFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsUnpaidFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotFullyDispatchedFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Drawing is resumed at the end of Refresh; events are suppressed while caches and the
            ' grid are cleared, so the clearing does not fire handlers.
            Me.Fields.Tabs.SuspendDrawing()
            WinForms.Settings.WFSV.IsSuppressEvents = True
            ' clear super filter linked lists
            FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = Nothing
            ' Setting each cached item to Nothing makes its filter combo box list load afresh.
            FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SaleByUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = Nothing

            ' grid header data
            Grid_DATA.CacheItem = Nothing

            ' clear out grid
            Me.Fields.Grid.Clear()
            WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Runs with IsInitialised still False, so Refresh resets the super filters and reloads
            ' the main filters before the flag is set.
            Me.Refresh()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try

                Me.Fields.Tabs.SuspendDrawing()

                ' The next line reloads the main filters unless all three hold: initialised,
                ' binder not dirty, filter data valid; e.g. initialised and clean but with invalid
                ' filter data, the filters still reload.
                If Not Me.IsInitialised Then Me.BusinessLogic.ResetSuperFilterValues()

                ' filters
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

                ' evaluate if filter selections happened
                If Not _dataBinder.Filters_IsValid() Then
                    ' Invalid filters always hide the content and reset to the default tab,
                    ' whatever IsFilterButtonClicked says.
                    Me.IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                SetContentPanelVisibility(Me.IsContentShowing)

                ' Only the Grid tab is handled, and its grid is refreshed only while content is
                ' showing.
                Select Case Fields.Tabs.SelectedTab

                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                End Select

                ' check scrollbars
                With ScreenWindow.ScreenPanel
                    .FindPanelById(WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                End With

                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                ' The main form menu items are refreshed only when RENNONOR.IsRefreshMenuCount is
                ' set.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is showing and auto-collapse is on;
                ' in every other case it is expanded.
                If Me.IsContentShowing AndAlso WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub


        Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
            ' Needs Initialise to have run first, since _view is created there; otherwise _view is
            ' Nothing.
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The Nothing checks let tab navigation be called before Initialise has created the
            ' fields.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Focus is given and the control selected; with no initial control, focus goes to the
            ' first filter instead.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' wrap lets tabbing past the last control return to the first, and tabStopOnly skips
            ' controls without a tab stop.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts at the collapse button in the expanded filter panel and moves
            ' forward, so the first tab-stop control after it gets focus.
            ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                ' If the main form's dock has no content panel, the method returns and the
                ' collapse button permission stays as it was.
                Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel Is Nothing Then Return
                contentPanel.Visible = isVisible
                If isVisible Then
                    ' The filter panel collapse button is usable only while content is visible;
                    ' with nothing showing it is disabled.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.All
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If
            End With
        End Sub

    End Class

End Namespace

Namespace SalesOrder.List

    ''' <summary>
    ''' Read-only value set once through the constructor, so a State cannot change after it is made.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property HasNoGridData As Boolean

        Public Sub New(HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub

    End Structure

End Namespace
