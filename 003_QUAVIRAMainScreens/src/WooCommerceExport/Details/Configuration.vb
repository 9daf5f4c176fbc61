' Acts as the hub of the WooCommerce Export details screen: it builds and owns the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View objects and exposes them to one
' another. Initialise must run before ShowScreen, because ShowScreen and Refresh use the Fields
' and BusinessLogic created there. ShowScreen clears the cached grid data and calls Refresh, which
' reloads the event-log grid only when its tab is selected. Errors in these steps set the
' abort-and-close state and send the screen to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceExport.Details
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' False from Initialise until the end of the first ShowScreen; while it is False,
        ''' BusinessLogic always reloads the grid.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' The last result returned by a custom method, written by the BusinessLogic button
        ''' handlers.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Declared without a type, so it returns Object and calls made through it, such as
        ''' ActiveControl and SelectNextControl, are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen()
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control in the content panel is named CancelButton.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Reset here so that after a repeated Initialise the next refresh reloads the grid
            ' unconditionally.
            IsInitialised = False

            ClearAbortAndClose()
            ScreenName = "WooCommerceExport.Details"
            ScreenTitle = "WooCommerce Export"

            Try

                ' Each object is created only once, so a second Initialise reuses the existing
                ' ones. The order matters: Controller's constructor attaches handlers to Fields
                ' controls and BusinessLogic methods, so both must exist before it. Creating
                ' Controller once also keeps those handlers from being attached twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

                ' Ensure the default tab is selected
                Fields.Tabs.SelectDefaultTab()

                ' View is initialised last, after the default tab has been selected.
                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndCloseScreenDataException(ex)
            Catch ex As Exception
                SetAbortAndClose(ErrorTypes.UnknownError, , ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the stored permission types to both action buttons and the event-log tab.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .ExportToWebButton.ControlPermissions.ApplyPermissionType()
                .SyncPreviewButton.ControlPermissions.ApplyPermissionType()

                .EventLog_WooCommerceTab.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' Clear the DATA property of grids that require a secure refresh.
            ' This will prevent any potentially stale data to display when the screen first opens.
            IsSuppressEvents = True

            ' Clear
            EventLog_WooCommerceGrid_DATA.CacheItem = Nothing
            Fields.EventLog_WooCommerceGrid.Clear()

            IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so RefreshGrids cannot take its
            ' early exit and the grid is loaded from the data layer.
            Refresh()

            ' Set the initialised flag to true
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Reset the content showing flag
                IsContentShowing = True

                ' Only the EventLog_WooCommerce tab has data to load; when any other tab is
                ' selected, no grid is touched.
                Select Case Fields.Tabs.SelectedTab

                    Case "EventLog_WooCommerce"
                        If IsContentShowing Then _businessLogic.RefreshGrids_EventLog_WooCommerceTab(Nothing, Nothing)

                End Select

                SelectInitialControl()

                ' Refresh menu item count if required
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()
                
            Catch ex As ScreenDataException
                ' A failed data-layer read in DataBinder throws ScreenDataException, so a failed
                ' grid load ends up here and marks the screen for abort and close.
                SetAbortAndCloseScreenDataException(ex)
            Catch ex As Exception
                SetAbortAndClose(ErrorTypes.UnknownError, , ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' The layout comes from View, which Initialise must already have created.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            ' All key handling lives in BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The null checks let tab navigation be called before Initialise has created Fields.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' When InitialControl is Nothing, focus is left where it is.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves focus among tab-stop controls in the content panel, including nested ones,
            ' wrapping from last to first, or from first to last when moving backward.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub


    End Class
End Namespace
