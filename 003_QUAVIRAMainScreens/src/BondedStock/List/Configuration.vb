' Sets up and drives the bonded stock overview screen, acting as the hub that the Fields,
' DataBinder, BusinessLogic, Controller and View helpers are each constructed with. Initialise
' creates those helpers and reuses them on later calls. ShowScreen clears the cached filter and
' grid data, then calls Refresh. Refresh uses the filters, the spawn parameters and the
' IsInitialised and IsFilterButtonClicked flags to decide whether the content panel is shown and
' the grid reloaded. Failures in Initialise and Refresh set an abort-and-close state, which is
' then reported to the main form.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.BO
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Dialogs
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base

Imports Telerik.WinControls.Data


Namespace BondedStock.List

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Properties"
        ''' <summary>
        ''' Stays False until ShowScreen finishes its first Refresh. While it is False, Refresh
        ''' resets the super filter values and reloads the main filters, and it keeps content hidden
        ''' unless the spawn parameters carry a call value.
        ''' </summary>
        Public Property IsInitialised As Boolean
        ''' <summary>
        ''' Once the filters are valid, this decides whether content is shown. Refresh also sets it
        ''' when the spawn parameters carry a visible filter value, and in this class only the
        ''' constructor clears it.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean
        Public Property SpawnParameters As SpawnParameters

#Region "private"

        Private _view As View

        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#End Region

#Region "Construction"

        Public Sub New()
            IsInitialised = False
            IsFilterButtonClicked = False
        End Sub

#End Region

#Region "Internal Properties"

        ''' <summary>
        ''' Looks up the content panel on every access. It returns Object, so members such as
        ''' ActiveControl and SelectNextControl are late bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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


        ''' <summary>
        ''' Shadows the base Fields with the screen-specific type by casting the shared _fields
        ''' field that Initialise fills.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property


        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name, so any active control named CancelButton counts.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Base overrides"

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ' The argument must be this screen's SpawnParameters type. The cast runs before the
            ' Try, so a mismatch is not turned into abort-and-close.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False

            ' Clears any abort flag left from an earlier run, so the Finally below reacts only to
            ' failures in this call.
            ClearAbortAndClose()
            ScreenName = "BondedStock.List"
            ScreenTitle = "Bonded Stock Overview"

            Try

                ' Each helper is created only when missing, so a repeated Initialise reuses the
                ' existing instances. Fields and View must exist before SelectDefaultTab and
                ' _view.Initialise run below.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As ScreenDataException
                ' ScreenDataException carries its own error type, parameter text and user message.
                ' Any other exception is recorded as ErrorType.ScreenInitialisation.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.ScreenInitialisation, , ex)
            Finally
                ' Runs on both catch paths, so a flagged failure always reaches the main form.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to the export button, the grid tab and every
        ''' filter control. A new filter control needs its own line here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .FilterVarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .VintageFilterTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsNonZeroStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while the caches and grid are cleared, so control handlers do
            ' not react to the reset.
            WFSV.IsSuppressEvents = True

            ' Clear cacheitems
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterVarietyID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it resets the super filters and
            ' reloads the main filters. The flag is set only afterwards.
            Refresh()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try

                Fields.Tabs.SuspendDrawing()
                'If not initialised, reset the super filter values
                If NOT IsInitialised Then
                    BusinessLogic.ResetSuperFilterValues()
                End If

                ' Main filters are reloaded unless three things all hold: the screen is
                ' initialised, the binder is not dirty and the filter panel data is still valid
                ' for these Fields. For example, on the first Refresh IsInitialised is False, so
                ' the filters are reloaded.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso
                        FILTER_PANEL_DATA.IsValid(Fields)) Then
                    _dataBinder.RefreshMainFilters()
                End If

                Dim hasValidFilters = _dataBinder.Filters_IsValid()

                ' Content is hidden when the filters are invalid, or on the first showing when no
                ' spawn call value was passed. For example, valid filters with no spawn value and
                ' IsInitialised False leave content hidden and select the default tab. Otherwise
                ' content shows only after the filter button was clicked or the spawn supplied a
                ' visible filter value.
                If (Not hasValidFilters) OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab reloads data, and only while content is visible.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. In every other case it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.ScreenInitialisation, , ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the layout from the View created in Initialise, so Initialise must run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Does nothing while Fields or its Tabs are missing.
            If (Not Fields Is Nothing) AndAlso (Not Fields.Tabs Is Nothing) Then _
                Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If (Not Fields Is Nothing) AndAlso (Not Fields.Tabs Is Nothing) Then _
                Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' When no initial control is set, focus goes to the first control after the collapse
        ''' button in the expanded filter panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

#End Region

#Region "Internal Procedures"

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves focus among tab-stop controls inside the content panel, including nested ones,
            ' and wraps from the last control to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Does nothing if the dock has no content panel. Otherwise the collapse button is visible
        ''' only while content is shown and is disabled when content is hidden.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim pnl As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                If pnl Is Nothing Then Exit Sub

                pnl.Visible = isVisible

                If isVisible Then .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Visible _
                    Else .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

            End With
        End Sub

#End Region

    End Class

End Namespace
