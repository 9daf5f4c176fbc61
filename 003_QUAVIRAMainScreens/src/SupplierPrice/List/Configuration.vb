' Builds and drives the supplier price list screen, and holds the objects that make it up.
' Initialise creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View
' objects, each given this configuration, then runs their set-up. ShowScreen clears the shared
' filter and grid cache items and the grid, calls Refresh, and only then sets IsInitialised.
' Refresh uses filter validity, the spawn parameters and IsFilterButtonClicked to decide whether
' the content panel shows, and refreshes the grid, state, focus and filter panel to match.
' Failures in Initialise or Refresh go through SetAbortAndClose and end in
' MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Constants

Namespace SupplierPrice.List

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Dynamic variables "

#Region " Panel references "

    Private _view As QUAVIRA.Main.Screens.SupplierPrice.List.View
    Private _dataBinder As QUAVIRA.Main.Screens.SupplierPrice.List.DataBinder
    Private _businessLogic As QUAVIRA.Main.Screens.SupplierPrice.List.BusinessLogic
    Private _controller As QUAVIRA.Main.Screens.SupplierPrice.List.Controller
    Private _customMethods As QUAVIRA.Main.Screens.SupplierPrice.List.CustomMethods

#End Region

#Region " View variables "

    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Stays True once set. Refresh copies it into IsContentShowing, so content keeps showing on
    ''' later refreshes while the filters stay valid.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' No type is declared, so this returns Object and calls made on it, such as ActiveControl
    ''' below, are late bound.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' Casts the inherited _fields to this screen's Fields type. It returns Nothing until
            ' Initialise has created it.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Compares by control name, so it is True only when the focused control inside the
            ' content panel is named exactly "CancelButton".
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#End Region

#Region " Initialise and refresh methods "

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, QUAVIRA.Main.Screens.SupplierPrice.List.SpawnParameters)

        ' Refresh reads False here as the first load, which forces the main filters to refresh and
        ' hides content unless the spawn parameters carry a call value.
        Me.IsInitialised = False

        ' Clears the abort state first so that the Finally block's IsAbortAndClose check is not
        ' left set from an earlier run.
        Me.ClearAbortAndClose()

        Me.ScreenName = "SupplierPrice.List"
        Me.ScreenTitle = "Supplier Prices"

        Try

            ' Each part is created only when missing, so calling Initialise again reuses the same
            ' objects and the Controller does not attach its event handlers twice.
            If _fields Is Nothing Then _fields = New QUAVIRA.Main.Screens.SupplierPrice.List.Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New QUAVIRA.Main.Screens.SupplierPrice.List.CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New QUAVIRA.Main.Screens.SupplierPrice.List.DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New QUAVIRA.Main.Screens.SupplierPrice.List.BusinessLogic(Me)
            ' The Controller constructor reads config.Fields and config.BusinessLogic, so both
            ' must already exist at this point.
            If _controller Is Nothing Then _controller = New QUAVIRA.Main.Screens.SupplierPrice.List.Controller(Me)
            If _view Is Nothing Then _view = New QUAVIRA.Main.Screens.SupplierPrice.List.View(Me)

            _customMethods.Initialise()

            ' Selects the default tab before the view is initialised.
            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ERROR_TYPE.UnhandledException, Nothing, ex)

        Finally

            ' This runs for both exception paths: any abort raised above reports a critical error
            ' on the main form.
            If Me.IsAbortAndClose Then

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to the three action buttons, the grid tab, the grid save
    ''' button and the seven filter controls. The grid cancel button and the filter panel buttons
    ''' are not included here.
    ''' </summary>
    Public Overloads Overrides Sub ApplyInitialPermissions()
        With Me.Fields

            .AddSupplierQuoteButton.ControlPermissions.ApplyPermissionType()

            .EditExportPricesButton.ControlPermissions.ApplyPermissionType()

            .ViewSupplierPriceImportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .GridSaveButton.ControlPermissions.ApplyPermissionType()

            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            .StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .SupplierQuoteIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the cache items and the grid are cleared, so these resets do
        ' not run the change handlers wired by the Controller.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

        SupplierPrice.List.FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing

        SupplierPrice.List.FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM = Nothing

        SupplierPrice.List.FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing

        SupplierPrice.List.FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing

        SupplierPrice.List.Grid_DATA.CacheItem = Nothing

        SupplierPrice.List.Grid_DATA.SupplierID_CACHEITEM = Nothing

        SupplierPrice.List.Grid_DATA.SupplierQuoteID_CACHEITEM = Nothing

        SupplierPrice.List.Grid_DATA.ProductID_CACHEITEM = Nothing

        Me.Fields.Grid.Clear()

        ' Events are turned back on before Refresh, so the refresh itself can raise handlers.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Set only after Refresh. The Refresh made from ShowScreen therefore still sees
        ' IsInitialised False.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' The main filters are reloaded unless the screen is initialised, the binder is not
            ' dirty and the filter panel data is valid. For example, initialised with IsDirty True
            ' gives Not (True AndAlso False), which is True, so the filters reload.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

            ' Content is hidden when the filters are invalid, or on the first load without a spawn
            ' call value. A plain ShowScreen with no call value therefore opens with the filter
            ' panel only.
            If Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then

                Me.IsContentShowing = False

                Me.Fields.Tabs.SelectDefaultTab(False)

            Else

                ' A spawn with a visible filter value acts as if Filter had been pressed, so
                ' content shows straight away.
                If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then

                    Me.IsFilterButtonClicked = True

                End If

                Me.IsContentShowing = Me.IsFilterButtonClicked

            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the "Grid" tab has refresh work. Any other selected tab skips the grid refresh
            ' and the grid permission update.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"

                    If Me.IsContentShowing Then

                        ' The grid data is loaded only while content is visible, but the
                        ' permissions below are refreshed either way.
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    End If

                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Refresh)

            End Select

            Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then

                MainForm.RefreshMenuItems()

            End If

            ' The filter panel collapses only when content shows and the auto-collapse setting is
            ' on. In every other case it is expanded.
            If Me.IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then

                CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)

            Else

                CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)

            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ERROR_TYPE.UnhandledException, Nothing, ex)

        Finally

            If Me.IsAbortAndClose Then

                ' Clears the dirty flag and refreshes the grid permissions before the critical
                ' error is reported.
                Me.DataBinder.IsDirty = False

                Me.BusinessLogic.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

#End Region

#Region " Custom methods "

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Tab methods "

    Public Overrides Sub SelectNext()
        ' Guards against calls made before Initialise has created Fields and its tabs.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

#End Region

#Region " Focus methods "

    Public Overrides Sub SelectInitialControl()

        ' An initial control, if one is set, takes priority. Otherwise focus goes to the first
        ' filter.
        If Me.InitialControl IsNot Nothing Then

            Me.InitialControl.Focus()

            Me.InitialControl.Select()

        Else

            Me.SelectFirstFilter()

        End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

        ' Moves among tab-stop controls inside nested containers of the content panel. wrap:=True
        ' means stepping past the last control returns to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()

        ' Starts from the collapse button in the expanded filter panel and moves forward, so focus
        ' lands on the next tab-stop control after it.
        Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

#End Region

#Region " Screen panel methods "

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields

            ' The panel is looked up in the main form's screen dock. If it is not there, nothing
            ' changes, including the collapse button's permission.
            Dim CP As CloudStreet.WinForms.Layout.Panels.LayoutPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

            If CP Is Nothing Then Exit Sub

            CP.Visible = isVisible

            If isVisible Then

                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

            Else

                ' The collapse button is hidden while there is no content, so the filter panel
                ' cannot be collapsed over an empty screen.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            End If

        End With
    End Sub

#End Region

End Class
End Namespace
