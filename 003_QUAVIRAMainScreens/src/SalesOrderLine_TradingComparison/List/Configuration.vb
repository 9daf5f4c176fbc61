' Runs the Trading Comparison list screen. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View objects, passes each one this configuration, selects the
' default tab and initialises the view. ShowScreen clears the cached filter items and the grid,
' calls Refresh, and then marks the screen initialised. Refresh decides whether to reload the main
' filters and whether content is shown, refreshes the Main tab grids, the state, the focus and the
' filter panel. Errors from Initialise and Refresh set the abort-and-close state, which is then
' reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_TradingComparison.List

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Members"

        ''' <summary>
        ''' These collaborators are created only when still Nothing, so later calls to Initialise
        ''' reuse the same instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

        Public Sub New()
            IsInitialised = False
            ' Starting True lets the first Refresh with valid filters show content without the
            ' filter button being pressed, because Refresh copies this flag into IsContentShowing.
            IsFilterButtonClicked = True
        End Sub

        ''' <summary>
        ''' Stays False until ShowScreen's first Refresh has finished, which forces that Refresh to
        ''' reload the main filters.
        ''' </summary>
        Public Property IsInitialised As Boolean

        Public Property IsFilterButtonClicked As Boolean

        Public Property SpawnParameters As SpawnParameters

#Region "Initialise Methods"

        ''' <summary>
        ''' The spawn parameters are stored again on every call, and IsInitialised is reset each
        ''' time, so the next ShowScreen reloads the main filters.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            Me.IsInitialised = False
            ' Clearing the abort flag first means the check in Finally only reacts to failures
            ' raised during this initialisation.
            Me.ClearAbortAndClose()

            ScreenName = "SalesOrderLine_TradingComparison.List"
            ScreenTitle = "Trading Comparison"

            Try

                ' Fields is created first and View last, and each one is built only if it is
                ' missing.
                If Fields Is Nothing Then
                    _fields = New Fields(Me)
                End If


                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' The default tab is selected before the view is initialised.
                Me.Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch sdex As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException passes on its own error type, parameter text and user
                ' message, while any other exception is recorded under the generic Exception error
                ' type.
                Me.SetAbortAndClose(CInt(sdex.ErrorType), sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                ' This runs on every path, so an abort set by either Catch block is always
                ' reported as a critical screen error.
                If Me.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This method calls ApplyPermissionType only for the controls listed here, so a filter
        ''' control left off the list is not handled by it.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                .ExportExcelReportButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()

                .FromDate1FilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ToDate1FilterDatePicker.ControlPermissions.ApplyPermissionType()

                .FromDate2FilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ToDate2FilterDatePicker.ControlPermissions.ApplyPermissionType()

                .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()

                .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterSaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()

                .ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Refresh Methods"

        ''' <summary>
        ''' Events are suppressed while the filter cache items and the grid are cleared. Suppression
        ''' is lifted before Refresh, so the reload that Refresh performs raises events normally.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Main Screen Fields

            FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = Nothing

            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing

            FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' Set after Refresh so that this first Refresh counts as a first load.
            Me.IsInitialised = True

        End Sub

        ''' <summary>
        ''' This can run many times, and it relies on Initialise having created the DataBinder and
        ''' BusinessLogic.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                Me.Fields.Tabs.SuspendDrawing()

                ' We will refresh the MAIN ONLY if it's the first load of the screen. 
                ' If it's not the first time, and the Filters are still valid, AND the Records are not dirty, then we won't reload the base records.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Check if we can contine (Required Filters are set)
                If Not _dataBinder.Filters_IsValid() Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    Me.IsContentShowing = IsFilterButtonClicked
                End If

                'toggle screen panel visibility
                Me.SetContentPanelVisibility(Me.IsContentShowing)

                ' Only the "Main" tab does any refresh work; any other tab name falls through and
                ' does nothing.
                Select Case Me.Fields.Tabs.SelectedTab

                    Case "Main"

                        If Me.IsContentShowing Then
                            ' The grids are refreshed only when content is visible, so hidden
                            ' content never loads grid data.
                            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        End If

                    Case Else

                End Select

                ' Reset the filter panel scrollbars.
                Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                ' Reset the status.
                _businessLogic.RefreshState()

                ' Select the correct control.
                Me.SelectInitialControl()

                ' Refresh the Menu counts.
                If RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is
                ' switched on; otherwise it expands, and the visibility flag is passed in both
                ' cases.
                If Me.IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch sdex As QUAVIRA.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(CInt(sdex.ErrorType), sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If Me.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' The content panel is looked up again on every access. Because the property is typed
        ''' Object, the members called on it are resolved late.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' Compares the name of the content panel's active control with "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        ''' <summary>
        ''' Delegates to the View, so Initialise must have run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region "Event occured"

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The null checks let tab navigation be called before Initialise has built Fields.
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focuses the configured initial control when there is one; otherwise it falls back to the
        ''' first filter.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Only tab-stop controls are considered, nested children are included, and the search
            ' wraps past the last control.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter() 'We should have this function in case the first visible and enable control is not the one we want to set the focus.
            ' The search moves forward from the collapse button inside the expanded filter panel,
            ' so the next tab-stop control after that button receives focus.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' If the content layout panel is not found, nothing changes, and that includes the
        ''' collapse button's permission.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields

                Dim layoutPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    ' The filter panel collapse button is enabled only while content is visible
                    ' and is disabled whenever content is hidden.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.AllowAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
