' Sets up and drives the sales dispatch list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View collaborators once each, passes this configuration to every
' one of them, and then lets the View initialise. ShowScreen turns off event handling while it
' clears the cached filter-panel and grid items and the grid. It then calls Refresh and only after
' that sets IsInitialised, so the first Refresh resets the super filter values. Refresh decides
' whether the content panel shows, reloads the Grid tab and collapses or expands the filter panel.
' Initialise and Refresh both send failures to SetAbortAndClose and report a critical error to
' MainForm.
Imports QUAVIRA.Common
Imports QUAVIRA.Main.Dialogs
Imports QUAVIRA.Main.SalesOrderDispatch
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Extensions
Imports QUAVIRA.Main.Screens.SalesOrder_Dispatch.Maintenance
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Utility
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder_Dispatch.List

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " COMPONENTS "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region " PROPERTIES "

        Public Property IsInitialised As Boolean = False
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters
        Friend ReadOnly Property Screen
            Get
                ' Looks up the content panel by its id in the screen window's panel tree each time
                ' it is read.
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
                Return _fields
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True when the content panel's focused control is named exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region " INITIALISATION "

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' Marking the screen uninitialised and clearing any earlier abort makes the Finally
            ' block react only to a failure in this run.
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "SalesOrder_Dispatch.List"
            ScreenTitle = "Sales Dispatch"

            Try

                ' Controller comes after Fields and BusinessLogic because its constructor reads
                ' both from this configuration to attach event handlers. The Is Nothing checks
                ' stop a repeat Initialise from building a second set of objects and attaching
                ' duplicate handlers.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab()
                _view.Initialise()

            Catch ex As ScreenDataException

                ' A ScreenDataException passes on its own error type, parameter text and user
                ' message. Any other exception is recorded under the generic Exception error type.
                SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)

            Finally

                ' Finally runs whether or not the call succeeded, so only a set abort flag raises
                ' the critical error.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Applies the configured permission type to the grid tab and the eight filter inputs.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .DispatchLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterSaleLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .ScheduledFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ScheduledToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()
            ' With events suppressed, clearing the cached items and the grid does not trigger
            ' handlers that check IsSuppressEvents.
            Settings.WFSV.IsSuppressEvents = True

            If FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM IsNot Nothing Then
                FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = Nothing
            End If
            If FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM IsNot Nothing Then
                FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = Nothing
            End If
            If FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM IsNot Nothing Then
                FILTER_PANEL_DATA.FilterSaleLocationID_CACHEITEM = Nothing
            End If
            If FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM IsNot Nothing Then
                FILTER_PANEL_DATA.DeliveryMethodID_CACHEITEM = Nothing
            End If
            If Grid_DATA.CacheItem IsNot Nothing Then
                Grid_DATA.CacheItem = Nothing
            End If
            If Grid_DATA.ChildCacheItem IsNot Nothing Then
                Grid_DATA.ChildCacheItem = Nothing
            End If
            Fields.Grid.Clear()
            Settings.WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it resets the super filter
            ' values and reloads the main filters before the flag is set.
            Refresh()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                If IsInitialised = False Then
                    BusinessLogic.ResetSuperFilterValues()
                End If

                ' Main filters are reloaded unless all three hold: the screen is initialised, the
                ' binder is not dirty, and FILTER_PANEL_DATA accepts the current Fields. For
                ' example, a clean initialised screen with valid filters skips the reload.
                If Not (IsInitialised AndAlso _dataBinder.IsDirty = False) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters always hide the content and return to the default tab. Valid
                ' filters show content only if IsFilterButtonClicked is set, which starts as True.
                If Not _dataBinder.Filters_IsValid Then

                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab()
                Else

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the "Grid" tab loads data, and only while content is showing. Any other tab
                ' name does nothing here.
                Select Case Fields.Tabs.SelectedTab
                Case "Grid"

                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    End If

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                SelectInitialControl()

                ' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. In every other case it is expanded, and the expand call receives
                ' the current visibility.
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else

                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException

                SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectNext()

            ' Guards calls made before Initialise has created Fields.
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
                Exit Sub
            End If

            Fields.Tabs.SelectNext()

        End Sub

        Public Overrides Sub SelectPrevious()

            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
                Exit Sub
            End If

            Fields.Tabs.SelectPrevious()

        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Focuses the screen's chosen initial control if there is one. Otherwise focus moves
            ' to the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub
#End Region

#Region " AUTO-COMPLETE SEARCH "

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

#End Region

#Region " CONTROLS "

        Friend Sub SelectFirstFilter()

            ' Starting from the collapse button, focus moves forward to the next tab-stop control,
            ' searching nested controls and wrapping around. This lands on the first filter input
            ' after the button.
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control) _
                .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields

                Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

                ' If the content panel is missing, neither its visibility nor the collapse
                ' button's permission changes.
                If contentPanel Is Nothing Then Exit Sub

                contentPanel.Visible = isVisible
                ' The collapse button is hidden whenever the content is hidden, so the filter
                ' panel cannot be collapsed over an empty screen.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
                End If
            End With
        End Sub


#End Region

    End Class
End Namespace
