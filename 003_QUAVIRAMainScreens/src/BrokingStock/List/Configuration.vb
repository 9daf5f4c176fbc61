' Acts as the hub of the broking stock list screen. Initialise builds the fields, data binder,
' business logic, controller and view, each only if it does not exist yet, and passes this object
' to each of them. ShowScreen clears the cached filter and grid data and empties the grid while
' events are suppressed, then calls Refresh, and sets IsInitialised only after that. The first
' Refresh therefore always reloads the main filters. Refresh decides whether the content panel
' shows, reloads the grid tab through BusinessLogic when it does, and collapses or expands the
' filter panel. Initialise and Refresh both turn any exception into SetAbortAndClose and then
' report a critical error to the main form.
Option Explicit On
Imports CSWF = CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BrokingStock.List


    Public Class Configuration : Inherits CSWF.Base.Configuration


#Region "PROPERTIES"

        ''' <summary>
        ''' Each collaborator is created in Initialise only while it is still Nothing, so a later
        ''' call to Initialise reuses the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller



        ''' <summary>
        ''' Initialise resets this to False and ShowScreen sets it to True only after its Refresh,
        ''' so that Refresh runs with False. While it is False, RefreshMainFilters empties the
        ''' filters and applies the spawn values.
        ''' </summary>
        Public Property IsInitialised() As Boolean = False
#End Region

#Region "PROPERTIES - STATE"

        ''' <summary>
        ''' Defaults to True, so on the first Refresh the content panel shows whenever the filters
        ''' are valid. Refresh copies this value into IsContentShowing.
        ''' </summary>
        Public Property IsFilterButtonClicked() As Boolean = True
#End Region


#Region "PROPERTIES - SPAWN PARAMETERS"


        Public Property SpawnParameters() As SpawnParameters

#End Region

#Region "PROPERTIES (INTERNAL)"


        ''' <summary>
        ''' Declared without a type, so the member calls made on it, such as ActiveControl and
        ''' SelectNextControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(CSWF.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property


#End Region


#Region "INTERNAL PROPERTIES"

        '***********************************************************************
        '   ALL FIELDS - USE SPARINGLY!!!
        '***********************************************************************
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                ' Narrows the inherited _fields to this screen's Fields type. It is Nothing until
                ' Initialise has created it.
                Return CType(_fields, Fields)
            End Get
        End Property
        '***********************************************************************
        '   LOGIC
        '***********************************************************************
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        '***********************************************************************
        '   DATA BINDER - handle binding data to screen controls.
        '***********************************************************************
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        '***********************************************************************
        '   IS USER CLICKING CANCEL BUTTON
        '***********************************************************************
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the active control's name with the literal "CancelButton", so a control
                ' with any other name gives False.
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region

#Region "REQUIRED TO OVERRIDE"



        Public Overrides Sub Initialise(ByVal spawnParameters As CSWF.Interfaces.ISpawnParameters)
            ' The cast runs before the Try, so a parameter of another ISpawnParameters type fails
            ' here and does not go through SetAbortAndClose.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)


            Me.IsInitialised = False
            ' Clears any earlier abort request, so a repeat call to Initialise is not reported as
            ' a critical error because of a past failure.
            Me.ClearAbortAndClose()

            Me.ScreenName = "BrokingStock.List"
            Me.ScreenTitle = "DP Broking Stock"

            Try
                ' Fields is created first because SelectDefaultTab and the view's Initialise below
                ' reach the controls through Me.Fields.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Me.Fields.Tabs.SelectDefaultTab(True)

                Me._view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own error type and messages. Any other
                ' exception is recorded with the fixed code 19 and the exception object itself.
                Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on every path, so a critical error is reported whenever the abort flag is
                ' set, whether it was set by the Catch blocks or earlier.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub


        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddBrokingStock_AddButton.ControlPermissions.ApplyPermissionType()

                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
        '****************************************************************************************************************
        '   SHOW SCREEN
        '   ~~~~~~~~~~~
        '****************************************************************************************************************

        Public Overrides Sub ShowScreen()
            ' Events are suppressed only while the caches and the grid are cleared. Drawing is
            ' resumed at the end of Refresh.
            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False
            Me.Refresh()

            ' Set only after Refresh, so the first Refresh sees False and reloads the filters
            ' together with the spawn values.
            Me.IsInitialised = True

        End Sub
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' The empty branch keeps the current filters only when the screen is initialised,
                ' the binder is not dirty and FILTER_PANEL_DATA.IsValid accepts the fields. On the
                ' first showing IsInitialised is False, so the filters are always reloaded.
                If (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) AndAlso FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                Else
                    Me._dataBinder.RefreshMainFilters()
                End If

                ' Filters_IsValid returns True unconditionally, so in practice content visibility
                ' follows IsFilterButtonClicked.
                If Me._dataBinder.Filters_IsValid() Then
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                Else
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                End If

                Me.SetContentPanelVisibility(Me.IsContentShowing)
                ' Only the "Grid" tab loads data here, and only while content is showing. For any
                ' other tab this step does nothing.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(CSWF.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' The filter panel collapses only when content is showing and auto-collapse is
                ' set. Otherwise ExpandFilterPanel receives the same flag.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    CSWF.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    CSWF.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub
#End Region

#Region "OVERRIDE"

        Public Overrides Function GetScreenView() As CSWF.Layout.Panels.LayoutPanel
            Return Me._view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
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
        ''' <summary>
        ''' Falls back to the first filter control when no initial control has been set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstFilter()
            End If
        End Sub

#End Region

#Region "INTERNAL SUBs"

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstFilter()
            ' Searches forward from the collapse button, with tab stops only, nested controls and
            ' wrap enabled, so the first tab-stop control after the button receives focus.
            Me.ScreenWindow.ScreenPanel.FindPanelById(CSWF.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub
        ''' <summary>
        ''' When the content panel is hidden, the filter panel's collapse button is disabled. If the
        ''' dock has no content panel, nothing changes at all.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim cp As CSWF.Layout.Panels.LayoutPanel = CSWF.Base.App.MainForm.ScreenDock.GetLayoutPanel(CSWF.Constants.View.CONTENT_PANEL)
                If cp IsNot Nothing Then
                    cp.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CSWF.Security.PermissionType.Enabled
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CSWF.Security.PermissionType.Disabled
                    End If
                End If
            End With
        End Sub

#End Region

    End Class
    ''' <summary>
    ''' An immutable value recording whether the grid has no data. The constructor parameter shares
    ''' the property's name, and Me. assigns the property.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData As Boolean
        Public Sub New(ByVal HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub

    End Structure

End Namespace
