Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder_StockReturn.List
''' <summary>
''' Holds screen state and owns the Fields, DataBinder, BusinessLogic, Controller and View objects
''' for the stock return list.
''' </summary>
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller

#Region " Screen States "

    ''' <summary>
    ''' Stays False until ShowScreen has finished its first Refresh, and is read there to tell a
    ''' first showing from later ones.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property IsFilterButtonClicked As Boolean = False

#End Region

#Region " Initialised Parameters "

    Public Property SpawnParameters As SpawnParameters

#End Region

    Public Sub New()
    End Sub

#Region " Properties "

    Friend ReadOnly Property Screen As Object
        Get
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' Compares the focused control by name only.
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Reset so that the next Refresh takes the first-time path, resetting super filter values
        ' and reloading the filters.
        Me.IsInitialised = False
        'Core - do not delete.
        ClearAbortAndClose()
        MyBase.ScreenName = "PurchaseOrder_StockReturn.List"
        MyBase.ScreenTitle = "Return Stock"


        Try

            '1. Fields, DataBinder, BusinessLogic, Controller and View objects must be instantiated in correct dependency order.
            '(dependency order of instantiation: Fields, DataBinder, BusinessLogic, Controller and View).
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Controller's constructor hooks Fields events to BusinessLogic methods, so both must
            ' exist before it runs. The Is Nothing checks keep existing objects on a repeat
            ' Initialise, so handlers are not added a second time.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            '2. Controller is called if not already instantiated.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            '3.
            Me.Fields.Tabs.SelectDefaultTab(True)

            '4.
            _view.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            'Rethrow error.
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If MyBase.IsAbortAndClose Then
                ' Runs after either catch, and also when nothing failed. ClearAbortAndClose at the
                ' start means only failures from this call raise the critical error.
                MainForm.ScreenCriticalError(Me, , , )
            End If

        End Try

    End Sub

#End Region

#Region " ApplyInitialPermissions "

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .DeliveryLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .OrderToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region " ShowScreen "

    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while cached data and the grid are cleared, so change handlers do
        ' not react to the clearing. They are turned back on before Refresh, whose filter loading
        ' needs them.
        WFSV.IsSuppressEvents = True

        ' Cleared so that Refresh reloads the delivery locations instead of reusing old ones.
        FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = Nothing

        'Grid Data.
        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ChildCacheItem = Nothing
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        'Refresh grids only if Filter has already been pressed.
        Refresh() 'Show last selected filters and grids.

        Me.IsInitialised = True
    End Sub

#End Region

#Region " Refresh "
    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()

            'First time initialisation.
            If Not Me.IsInitialised Then Me.BusinessLogic.ResetSuperFilterValues()

            'If the Filters are NOT valid then initialise them.
            If Not Me.IsInitialised OrElse Me.DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                'Get the preset default mandatory values and/or the previous saved values - for BOTH visible and invisible filters.
                Me.DataBinder.RefreshMainFilters()
            End If

            'If not filter valid (even after initialisation) then collapse filter e.g. B/ screens.
            'OR if Visible Filter spawnCall then set IsFilterButtonClicked (to show content panel).
            If Not Me.DataBinder.Filters_IsValid OrElse
                Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised Then

                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                'Either FilterButton clicked.
                If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
                ' Content shows only after the Filter button has been clicked, or when a
                ' visible-filter spawn call marks it as clicked.
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            'If we are auto-refreshing e.g. B/ screens then refresh grids.
            'If not auto-refreshing then refresh grids only if Filter has already been pressed.
            'If we hide FilterButton and just have Hidden filters behind the scenes then grids are only refreshed if they have been pre-selected (values come from B/ screens) i.e. IsFilterButtonClicked = False.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    'Only refresh Grids if ContentPanel has already been visible e.g. not 1st time ScreenShown.
                    If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

            End Select

            'Reset scrollbar when go into screen and also when perform a search from top.
            MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            'Set tabIndex of first control.
            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            'Collapse Filter Panel if ContentPanel is showing.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            'Rethrow error.
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , )

        End Try

    End Sub

#End Region

#Region " GetScreenView "

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return Me._view.CreateScreen()
    End Function

#End Region

#Region " KeyDown "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " SelectNext / SelectPrevious "

    Public Overrides Sub SelectNext()
        ' Fields or Tabs may still be Nothing if navigation arrives before Initialise has built
        ' them.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

#End Region

#Region " SelectControl "
    Public Overrides Sub SelectInitialControl()
        'If a specific Control e.g. PollSelector, is passed as spawn parameter
        'OR got defined in the InitialTab, column e.g. PollSelector, PayRunConfiguration.
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' The search starts from the collapse button and moves forward through tab stops, so focus
        ' lands on the first filter after it, wrapping if needed.
        DirectCast(MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub
#End Region

#Region " SetContentViewVisibility "

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Me.Fields
            Dim contentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel =
                App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            ' If the content panel is not in the dock, neither the panel nor the collapse button
            ' is changed.
            If contentPanel Is Nothing Then Return

            With contentPanel
                .Visible = isVisible
            End With

            If isVisible Then
                ' While results show, the collapse button is hidden. While they are hidden it is
                ' read-only, so the filter panel cannot be collapsed with nothing beneath it.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If

        End With

    End Sub

#End Region

End Class
End Namespace
