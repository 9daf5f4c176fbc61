' Drives the Client Invoice Summary details screen through its life cycle. `Initialise` creates
' the fields, data binder, business logic, controller and view in a fixed order, then selects the
' default tab. `ShowScreen` clears the cached filter and grid data and then calls `Refresh`.
' `Refresh` reloads the filters when needed, decides whether content is shown, loads the selected
' tab and then restores focus and the filter panel. The public flags carry state between calls and
' separate the first load from later refreshes. Any failure goes through `SetAbortAndClose` and
' ends in `MainForm.ScreenCriticalError`.
Imports Screen = QUAVIRA.Main.Screens.ClientInvoiceSummary.Details
Imports Constants = QUAVIRA.Main.Screens.ClientInvoiceSummary.Details.Constants
Imports View = QUAVIRA.Main.Screens.ClientInvoiceSummary.Details.View
Imports Settings = CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Forms
Imports System.Windows.Forms

Namespace ClientInvoiceSummary.Details

    Partial Public Class Configuration
        Inherits Base.Configuration

#Region "Declarations"

        ''' <summary>
        ''' These collaborators are created on the first `Initialise` and reused by any later call.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Stays False until the first `ShowScreen` has finished its `Refresh`. While it is False,
        ''' `Refresh` forces a filter reload and applies the spawn parameters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' True only while `Refresh` sets the report tab's filters itself.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Set once the report tab has loaded in `Refresh`; reset by `Initialise`.
        ''' </summary>
        Public Property ClientInvoiceSummaryReportTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' `Refresh` shows content only when this is True. It is set here when the spawn parameters
        ''' carry a visible filter.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

#End Region

#Region "Properties"

        ''' <summary>
        ''' Looks the content panel up again on every read; the result is untyped.
        ''' </summary>
        Friend ReadOnly Property Screen()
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
                ' `_fields` comes from the base class and is cast to this screen's `Fields` type.
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True when the content panel's focused control is named `"CancelButton"`.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Initialisation"

		Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			Me.IsInitialised = False
            Me.ClientInvoiceSummaryReportTab_IsInitialised = False

			' Clears abort state left by an earlier run, so the `Finally` below reacts only to
			' failures in this call.
			Me.ClearAbortAndClose()

			Me.ScreenName = "ClientInvoiceSummary.Details"
			Me.ScreenTitle = "Client Invoice Summary"

			Try
				' Order matters: the `Controller` constructor subscribes to `Fields` events and
				' binds them to `BusinessLogic` methods, so those two must exist first.
				If Me._fields Is Nothing Then Me._fields = New Fields(Me)
				If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
				If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
				If Me._view Is Nothing Then Me._view = New View(Me)

                Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

			Catch ex As ScreenDataException
                ' A `ScreenDataException` supplies its own error type and messages. Any other
                ' exception is reported as a screen initialisation error.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
			Catch ex As exception
                Me.SetAbortAndClose(UserErrorMessageType.ScreenInitialisationError, exception:=ex)
			Finally
                ' Runs after either catch, so the main form shows the critical error whichever
                ' failure set the abort flag.
                If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

        ''' <summary>
        ''' Applies the permission type to both tabs and to every filter control. A new filter
        ''' control needs a line here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .MainTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceSummaryReportTab.ControlPermissions.ApplyPermissionType()

                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .SaleByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StatementDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .StatementDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

                .IsWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotWWAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotSentFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Refresh"

        Public Overrides Sub ShowScreen()
            ' Events stay suppressed through the shared `WFSV` setting while the caches, the
            ' report filter and the grid are cleared.
            Me.Fields.Tabs.SuspendDrawing()
            Settings.WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.SaleByUID_CACHEITEM = Nothing 'clear the cache so client filters can be repopulated

            ' Cleared so that `Refresh` can apply the spawned report ID again on this load.
            Me.Fields.ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter = Nothing

            Grid_DATA.CacheItem = Nothing
            Grid_DATA.ChildCacheItem = Nothing

            Me.Fields.Grid.Clear()

            Settings.WFSV.IsSuppressEvents = False
            ' `Refresh` runs while `IsInitialised` is still False, so it reloads the filters and
            ' applies the spawn parameters; only then is the flag set.
            Me.Refresh()
            _IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()

                'do dirty check and call to method to refresh and populate the filters
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                'no valid filters, don't proceed with the screen data load
                If Not _dataBinder.Filters_IsValid Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                ElseIf Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    'show content for the tab based on the where filters from first screen load
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                SetContentPanelVisibility(Me.IsContentShowing)

                ' Only on the first load, and only when the spawn parameters ask for the report
                ' tab: switch to that tab and copy in any spawned summary ID. The progress flag is
                ' raised around the assignment.
                If Not IsInitialised AndAlso Me.SpawnParameters.IsClientInvoiceSummaryReportTab Then
                    Me.Fields.Tabs.SelectTab(Me.Fields.ClientInvoiceSummaryReportTab)
                    IsScreenTabFilterRefreshInProgress = True
					If Me.SpawnParameters.ClientInvoiceSummaryReport_ClientInvoiceSummaryID.HasValue Then Me.Fields.ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter = Me.SpawnParameters.ClientInvoiceSummaryReport_ClientInvoiceSummaryID
                    IsScreenTabFilterRefreshInProgress = False
                End If

                'load the data for this tab into the controls
                With Me.Fields.Tabs
                    ' Loads data only for the selected tab, and only when content is showing.
                    Select Case .SelectedTab
                        Case Is = TAB_MAIN
                            If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        Case Is = TAB_CLIENTINVOICESUMMARYREPORT
                            IsScreenTabFilterRefreshInProgress = True
                            ' Tab filters reload on the first visit to the tab or when
                            ' `TAB_CLIENTINVOICESUMMARYREPORT_FILTER_DATA.IsValid` returns False
                            ' for the current fields.
                            If Not ClientInvoiceSummaryReportTab_IsInitialised OrElse Not TAB_CLIENTINVOICESUMMARYREPORT_FILTER_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshTabFilters_ClientInvoiceSummaryReportTab()
                            IsScreenTabFilterRefreshInProgress = False
                            If Me.IsContentShowing Then
                                _dataBinder.ClientInvoiceSummaryReportTab_BindReport()
                                _view.DisplayClientInvoiceSummaryReportReportPanel()
                            End If
                            ' Marked initialised even when content is hidden, so later refreshes
                            ' reload the tab filters only when they are invalid.
                            ClientInvoiceSummaryReportTab_IsInitialised = True
                    End Select
                End With

                Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                ' State is refreshed after the tab data has loaded.
                _businessLogic.RefreshState()

                Me.SelectInitialControl()

                ' The menu items are refreshed only when the shared helper flag
                ' `IsRefreshMenuCount` is set.
                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is visible and auto-collapse is on.
                ' In every other case it is expanded.
                If Me.IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As exception
                Me.SetAbortAndClose(UserErrorMessageType.ScreenDataError, exception:=ex)
            Finally
                If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region "View"

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		''' <summary>
		''' Key handling is delegated entirely to the business logic.
		''' </summary>
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
		End Sub

        Public Overrides Sub SelectNext()
            ' Does nothing until `Initialise` has created the fields and tabs.
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focuses the base class's `InitialControl` when there is one; otherwise focus goes to the
        ''' first filter.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub


		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves among tab-stop controls inside nested containers and wraps from the last
			' control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts at the collapse button, so focus lands on the next tab-stop
            ' control after it in the expanded filter panel.
            CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)

            With Fields
                ' If the main form's dock has no content panel, neither its visibility nor the
                ' collapse button permission changes.
                Dim contentPanel As LayoutPanel = MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel Is Nothing Then Exit Sub

                contentPanel.Visible = isVisible

                ' The collapse button gets full permission only while content is visible; while
                ' content is hidden it is read-only.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                End If
            End With

        End Sub


#End Region

    End Class

End Namespace
