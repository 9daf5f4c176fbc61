' Drives the product price list screen, from setup through filtering to showing results.
' Configuration builds its collaborators once in Initialise: fields, custom methods, data binder,
' business logic, controller and view. Each one receives the configuration and reaches the others
' through its properties. Controller's constructor reads Fields and BusinessLogic, so those must
' exist before it is built. ShowScreen clears the filter and grid caches, then calls Refresh.
' Refresh rebinds filters when needed, decides whether the content panel is shown, refreshes the
' grid tab and state, and restores focus and the filter panel layout. Failures in Initialise and
' Refresh are passed to SetAbortAndClose and then to the main form's critical error handler.
Imports QUAVIRA.Main.Screens.ProductPrice.List.Constants

Namespace ProductPrice.List

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Membership"
    ''' <summary>
    ''' Collaborators are created only while still Nothing, so calling Initialise again on the same
    ''' configuration reuses them, and the handlers the Controller attached are not added a second
    ''' time.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region "Properties"
    'General Properties
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Refresh shows the content panel only when this is True, provided the filters are valid and
    ''' the spawn check passes; Refresh sets it but never clears it.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False

    'SpawnParameters
    Public Property SpawnParameters As SpawnParameters

    'Results from Custom Methods
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

    'Access Properties
    Friend ReadOnly Property Screen As Object
        Get
            ' Finds the content panel by id on every call rather than caching it; the result is
            ' typed Object, so members called on it are resolved at run time.
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Matches the focused control by its name string only, so a cancel button with any
            ' other name is not recognised.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

#Region "Initialise"
    ''' <summary>
    ''' Resets IsInitialised to False so that the next Refresh rebinds the main filters and treats
    ''' the screen as a first show.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        'SpawnParameters
        Me.SpawnParameters = spawnParameters

        'Setup Screen
        IsInitialised = False

        'ClearAbort
        Me.ClearAbortAndClose()

        Me.ScreenName = "ProductPrice.List"
        Me.ScreenTitle = "Product Prices"

        ' The abort flag was cleared just above, so the Finally check below reacts only to
        ' failures raised inside this Try.
        Try

            ' Construction order matters: Controller's constructor attaches handlers from Fields
            ' controls to BusinessLogic methods, so both must be built before it.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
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

            ' Custom methods are initialised before the default tab is chosen and before the view
            ' builds its layout.
            CustomMethods.Initialise()

            ' Refresh calls this with False when it hides the content panel; here True is passed
            ' during setup.
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' Screen data exceptions carry their own error type, message, parameter text and user
            ' message into the abort.
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception aborts with the fixed error type 19 and keeps the exception
            ' object itself.
            Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' The critical error handler runs only when an abort was recorded, whichever Catch
            ' recorded it.
            If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the configured permission to each listed control. Filter panel buttons and the grid
    ''' cancel button are not listed, so a new filter control must be added here to get its
    ''' permission. The collapse button's modal permission is set separately in
    ''' SetContentPanelVisibility.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .EditExportPricesButton.ControlPermissions.ApplyPermissionType()
            .ViewProductPriceImportButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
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
            .FilterSupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .MinProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
            .MaxProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Drawing is suspended here and resumed at the end of Refresh, so the cache reset and the
    ''' first refresh happen without repainting in between.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        'Cache
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' Setting the cached filter items to Nothing, with events suppressed, stops change
        ' handlers from firing while the lookups are discarded.
        FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
        ' The grid's own cache and its column lookup caches are cleared the same way, before the
        ' grid rows are cleared.
        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ClientTypeID_CACHEITEM = Nothing
        Grid_DATA.StockTypeID_CACHEITEM = Nothing
        Grid_DATA.ProductID_CACHEITEM = Nothing

        Fields.Grid.Clear()

        ' Events are switched back on before Refresh, so changes made while rebinding raise their
        ' handlers again.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' When ShowScreen follows Initialise, IsInitialised is still False during this call, so
        ' Refresh rebinds the filters and hides the content unless a spawn call value exists.
        Refresh()

        ' Set only after the first Refresh, so later Refresh calls rebind only when the binder is
        ' dirty or the filter cache fails validation.
        IsInitialised = True
    End Sub

#End Region

#Region "Refresh"
    ''' <summary>
    ''' Recomputes the whole screen from the current filters. The steps are: rebind, decide
    ''' visibility, refresh the grid, reset the scrollbars, refresh state, set focus, then collapse
    ''' or expand the filter panel.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try
            'Reset
            Fields.Tabs.SuspendDrawing()

            'Bind (re-cache if dirty)
            If (Not IsInitialised OrElse DataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                ' Runs when the screen is not yet initialised, when the binder is marked dirty, or
                ' when the cached filter data no longer validates against the current fields.
                DataBinder.RefreshMainFilters()
            End If

            'Are we showing Content Screen or not!
            If Not DataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                ' Hidden when the filters are invalid, or on a first show without a spawn call
                ' value. For example, opening from a menu with no spawn value gives valid filters
                ' and IsInitialised False, so the content stays hidden.
                Me.IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' A spawn call with visible filter values counts as a filter click, so the results
                ' show straight away. The flag stays True for later refreshes.
                If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If

                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            SetContentPanelVisibility(Me.IsContentShowing)

            'cater for when Filters have changed
            Select Case Fields.Tabs.SelectedTab
                ' Only the tab named Grid has refresh work; any other selected tab skips straight
                ' to the scrollbar reset.
                Case "Grid"

                    'refresh grids (only if executing the filter)
                    If Me.IsContentShowing Then
                        ' Grid data reloads only when results are showing. Control permissions are
                        ' refreshed on every Grid pass, even when hidden, using the same
                        ' interaction type value as the Finally block.
                        BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    BusinessLogic.Grid_RefreshControlPermissions(CType(2, CloudStreet.WinForms.Constants.UserInteractionType), Nothing)

            End Select

            'Reset Scroll Bars
            Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            'State
            BusinessLogic.RefreshState()

            'Set the Initial Control
            SelectInitialControl()

            ' The main menu items are refreshed only when this shared helper flag is set.
            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when results are showing and the auto-collapse
            ' setting is on; in every other case it is expanded.
            If Me.IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            ' Pairs with the SuspendDrawing calls made at the start of this method and in
            ' ShowScreen.
            Fields.Tabs.ResumeDrawing()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If Me.IsAbortAndClose Then
                ' On abort the dirty flag is cleared and grid permissions are reapplied before the
                ' screen is reported as a critical error.
                DataBinder.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(CType(2, CloudStreet.WinForms.Constants.UserInteractionType), Nothing)
                My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub
#End Region

#Region "Views"
    ''' <summary>
    ''' Depends on Initialise having created _view; calling it earlier finds no view to build from.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function
#End Region

#Region "KeyDown"
    ''' <summary>
    ''' Key presses are handled entirely by BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        BusinessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Select"
    Public Overrides Sub SelectNext()
        ' Guarded because tab navigation can be requested before Initialise has created Fields or
        ' its Tabs.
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
        ' Focuses and then selects the preset initial control; without one, focus goes to the
        ' first filter.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Searches the content panel, visiting only tab stops, including nested containers, and
        ' wrapping at the end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button and moves forward with wrapping, so focus lands on the
        ' first tab-stop control after it in the expanded filter panel.
        Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields
            ' Looks the panel up through the main form's screen dock rather than ScreenWindow. If
            ' it is not found, the method returns and leaves the collapse button's permission
            ' unchanged.
            Dim contentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel Is Nothing Then Return
            contentPanel.Visible = isVisible

            ' The collapse button is usable only while results are visible; when the content is
            ' hidden it gets no access.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
            End If
        End With

    End Sub

#End Region

End Class

#Region "View State"
''' <summary>
''' An immutable value holding a single flag, set once through the constructor.
''' </summary>
Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean
    Public Sub New(ByVal HasInvalidGrid As Boolean)
        Me.HasInvalidGrid = HasInvalidGrid
    End Sub
End Structure
#End Region

#Region "Controller"
''' <summary>
''' Holds no state: its constructor only attaches control events to BusinessLogic handlers. Enter
''' pressed in the search box, the combo boxes, the selectors and the strength boxes is routed to
''' FilterButton_Click, so Enter behaves like the filter button. The check boxes get only toggle
''' handlers.
''' </summary>
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config

            ' Grid save and cancel route to separate handlers, and the cancel handler name carries
            ' no grid prefix.
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.EditExportPricesButton.Click, AddressOf .BusinessLogic.EDITEXPORTPRICESBUTTON_Click
            AddHandler .Fields.ViewProductPriceImportButton.Click, AddressOf .BusinessLogic.VIEWPRODUCTPRICEIMPORTBUTTON_Click

            'Grid
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' The grid's change, leave, editor-initialised and row-click events all go to
            ' BusinessLogic, alongside its button clicks.
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            'Buttons - Filter Panel
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Filters
            'TextBoxes
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' The same FilterButton_Click handler serves both this Enter key and the filter
            ' button's Click.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'ComboBoxes
            'ClientType
            AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'StockType
            AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'ProductType
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'ProductCategory
            AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'ProductSubCategory
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            'CheckBoxes
            AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
            'ComboBoxes
            'Producer
            AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            'SupplierID
            AddHandler .Fields.FilterSupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.FilterSupplierIDFilterSelector_TextChanged
            ' Each selector has a companion button with its own click handler, separate from the
            ' selector's text-changed handler.
            AddHandler .Fields.FilterSupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.FilterSupplierIDFilterSelector_Button_Click
            AddHandler .Fields.FilterSupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            'IsAgency
            AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged

            'IsVindies
            AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged

            'IsAgencyOrVindies
            AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged

            'IsNotAgencyAndNotVindies
            AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged

            'ProductID
            AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
            AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            'MinProductStrength
            AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
            ' The strength boxes also handle Leave, as well as TextChanged and Enter.
            AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
            AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            'MaxProductStrength
            AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
            AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
            AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With
    End Sub
End Class
#End Region

End Namespace
