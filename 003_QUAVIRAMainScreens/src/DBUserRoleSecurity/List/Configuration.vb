Option Explicit On
Option Strict Off
Option Infer On

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Filters
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Bars
Imports CloudStreet.WinForms.Layout.Popups
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security.Permissions
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Bars
Imports CloudStreet.WinForms.Controls.Evaluations
Imports CloudStreet.WinForms.Controls.Menus
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Trees
Imports CloudStreet.WinForms.Controls.Tabs
Imports CloudStreet.WinForms.Controls.Images
Imports CloudStreet.WinForms.Constants.Toolbar
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Main.Screens.DBUserRoleSecurity.Editor

Namespace DBUserRoleSecurity.List

    ''' <remarks>
    ''' This screen fetches all rows based on the Filters applied.
    ''' </remarks>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        ''' <remarks>
        ''' Creating the View and Controller objects is the responsibility of the Configuration object.
        ''' </remarks>
        Private _view As View
        ''' <summary>
        ''' These parts are created only when missing, so a repeated Initialise keeps the existing
        ''' instances.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Only true when all initialisation is completed.
        ''' </summary>
        ''' <remarks>
        ''' True only when all initialisation is completed.
        '''  This is used as a short circuit for certain operations (like shutting down events).
        ''' </remarks>
        Property IsInitialised() As Boolean
        ''' <summary>
        ''' Starts True, so the first Refresh with valid filters shows content without pressing
        ''' Filter.
        ''' </summary>
        Property IsFilterButtonClicked() As Boolean
        Property SpawnParameters() As SpawnParameters

        Public Sub New()
            IsInitialised = False
            IsFilterButtonClicked = True
        End Sub

        ''' <summary>
        ''' This method is triggered only once. It should be used to 
        '''  create Configuration, Business Logic and control details that only need
        '''  to be created once. Creating a LOT of controls at once can hang up Windows,
        '''  so grabbing a very large GDI handle (like a TABLELAYOUTPANEL) needs to be created
        '''  ONLY when that Tab Page is shown. This is best done in "ShowScreen".
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ' A wrong parameter type throws here. Nothing passes through as Nothing.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Resetting this makes the next Refresh behave as a first load.
            IsInitialised = False
            Me.ClearAbortAndClose()

            'The Screen Name is the Business Object namespace cascaded down to the SignatureName
            '  The Business Object's Namespace is modelled in the FunctionTreeView table in the database.
            ScreenName = "DBUserRoleSecurity.List"
            ScreenTitle = "Role Permissions"

            Try

                If _fields Is Nothing Then _fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                If _controller Is Nothing Then _controller = New Controller(Me)

                If _view Is Nothing Then _view = New View(Me)


                ' The default tab is chosen before the View initialises.
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()


            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\Configuration.vb", "Initialise")
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                'BaseControl_ControlPermissions

                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .UserRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SecurityGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <remarks>
        ''' This method calls the other methods to set and format the data.
        ''' </remarks>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            'This code will state the usual values and display them...
            WFSV.IsSuppressEvents = True
            ' Events are suppressed so clearing the filter caches and grid does not trigger the
            ' change handlers.
            FILTER_PANEL_DATA.UserRoleID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False


            ' IsInitialised is still False here, so Refresh reloads the filters and the grid
            ' unconditionally.
            Refresh()

            ' Set only after the first full Refresh, so later changes take the incremental paths.
            IsInitialised = True

        End Sub

        ''' <remarks>
        ''' This code will SELECT and refresh all of the Data for this screen.
        ''' N.B. The Data can be selected from Cache or Database, because the DataBinder components handle this.
        ''' </remarks>
        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()


                ' Filter lists are reloaded on first load, when the binder is dirty, or when their
                ' cache is invalid.
                If (IsInitialised = False OrElse _
                     _dataBinder.IsDirty = True) OrElse _
                     FILTER_PANEL_DATA.IsValid(Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' With invalid filters, content is hidden and the default tab selected. With valid
                ' filters, content shows only once Filter has been pressed.
                If _dataBinder.Filters_IsValid() = False Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    'There is a valid combination of Filters...
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)


                ' Only the selected tab's grid is refreshed.
                Select Case Fields.Tabs.SelectedTab

                    Case Fields.GridTab.Name
                        If IsContentShowing = True Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                End Select

                Rem The next line will refresh the FilterPanelControls...
                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                ' This must follow the grid refresh so Export reflects the newly loaded cache.
                _businessLogic.RefreshState()
                SelectInitialControl()

                Rem To stop recurring NULLREFERENCE Exception...
                If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then
                    MainForm.RefreshMenuItems()
                End If


                ' The panel auto-collapses only when content is showing and the setting is on.
                If (IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel = True) Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                ' Non-screen exceptions are reported with error type 19.
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\Configuration.vb", "Refresh")
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            'Call the View object. This gathers the View details Creates the Panel.
            Return (_view.CreateScreen)
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub


        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Only tab stops are considered, nested controls included, wrapping at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button, so focus lands on the first control
            ' after it.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields

                Dim oLayoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                ' Without a content panel nothing changes, including the collapse button's
                ' permission.
                If oLayoutPanel Is Nothing Then Exit Sub

                oLayoutPanel.Visible = isVisible

                If isVisible = True Then
                    ' The filter panel can be collapsed only while content is visible.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.DisabledHideRestriction
                End If

            End With
        End Sub

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' Screen is typed Object, so this is late-bound; Option Strict Off in this file
                ' allows it.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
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
                Return CType(_fields, Fields)
            End Get
        End Property

    End Class

End Namespace
