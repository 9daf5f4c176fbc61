' Sets up and drives the Total Stock list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, passing each one this Configuration. ShowScreen then
' clears the cached filter lookups and the grid and calls Refresh. Refresh decides whether the
' content panel is shown, reloads the grid when the Grid tab is selected, and sets focus and the
' filter panel's collapse state. Initialise and Refresh both catch errors and route them through
' SetAbortAndClose, so MainForm.ScreenCriticalError handles the failure instead of the exception
' escaping.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Constants.Search

Imports QUAVIRA.Main.Business.Logic
Imports QUAVIRA.Main.Screens.Stock_Total.List

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Tabs
Imports CloudStreet.WinForms.Events
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Structures

Imports CloudStreet.Extensions
Imports CloudStreet.Windows.Forms
Imports CloudStreet.Logging.LoggingHelper
Imports CloudStreet.Logging.ScreenDataLogger

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants.Entities
Imports QUAVIRA.Common.DB
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Security
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main
Imports QUAVIRA.Main.CacheManager
Imports QUAVIRA.Main.Security
Imports QUAVIRA.Main.UserSettings

Namespace Stock_Total.List

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ' ************************************************************************************************************
    ' ************************************************************************************************************
    '  NOTE: 
    '   Screens must contain at least one Filter for the Grid to load data into the Grid (Important)
    '   If no filters are required to be set create a filler1, filler2 filter which connects to a hidden textbox that contains "*.*"
    '   This feature prevents data from being spawned unnecessarily
    ' ************************************************************************************************************
    ' ************************************************************************************************************

#Region "Declarations"

    ''' <summary>
    ''' Built last in Initialise. GetScreenView relies on it, so it must not be called before
    ''' Initialise.
    ''' </summary>
    Private _view As View

    ''' <summary>
    ''' The three helpers are created once, each with this Configuration, and are reused by later
    ''' Initialise calls.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Stays False from Initialise until the first Refresh inside ShowScreen finishes. Until then,
    ''' Refresh always rebuilds the main filters and, without a spawn value, keeps the content
    ''' hidden.
    ''' </summary>
    Public Shadows Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Decides content visibility whenever the filters are valid. This class only ever sets it to
    ''' True and never resets it.
    ''' </summary>
    Public Shadows Property IsFilterButtonClicked As Boolean = False

    ''' <summary>
    ''' Refresh reads HasSpawnCallValue and HasVisibleFilterSpawnCallValue from this to decide how
    ''' the screen first appears.
    ''' </summary>
    Public Shadows Property SpawnParameters As SpawnParameters

#End Region

#Region "Initialise"

    ''' <summary>
    ''' The abort state is cleared first, so the Finally block only reacts to a failure raised
    ''' during this call.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        IsInitialised = False

        ClearAbortAndClose()

        ScreenName = "Stock_Total.List"
        ScreenTitle = "Total Stock"

        Try

            ' The Is Nothing guards keep the existing instances on a repeat Initialise. The order
            ' matters: Controller's constructor attaches handlers through config.Fields and
            ' config.BusinessLogic, so both must exist first. Building a second Controller would
            ' attach every handler twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' ************************************************************************************************************

            Fields.Tabs.SelectDefaultTab(True)

            ' ************************************************************************************************************

            _view.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' Screen-level failures pass on their own error type and user message, without the
            ' exception object.
            SetAbortAndClose(ex.ErrorType, ex.Message, nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is reported as an APPLICATION_ERROR, carrying the exception
            ' itself.
            SetAbortAndClose(DATA_TYPE.APPLICATION_ERROR, nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs on success too, but only escalates when a catch block set the abort state.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the configured permission type to the action buttons, the grid tab and each filter
    ''' control, once at start-up.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
            .RefreshCurrentStockButton.ControlPermissions.ApplyPermissionType()

            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            .FilterSupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .FilterSupplierQuoteIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()

            .VintageFilterTextBox.ControlPermissions.ApplyPermissionType()

            .IsDutyPaidStockRequiredFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .HasDutyPaidStockFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsRecentLowDutyPaidStockFilterCheckBox.ControlPermissions.ApplyPermissionType()

            .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region "Data Refresh"

    ''' <summary>
    ''' Drawing and events are suspended while the cached combo lookups and the grid are cleared.
    ''' Events are re-enabled before Refresh repopulates the controls.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' ************************************************************************************************************

        Fields.Tabs.SuspendDrawing()

        SETTINGS.WFSV.IsSuppressEvents = True

        ' ************************************************************************************************************

        FILTER_PANEL_DATA.FilterSupplierQuoteID_CACHEITEM = Nothing

        ' Each filter combo box's cached lookup item is dropped. The supplier and product
        ' selectors have no cache item reset here.
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing

        ' The grid's cached item is cleared together with its visible rows.
        Grid_DATA.CacheItem = Nothing

        ' ************************************************************************************************************

        Fields.Grid.Clear()

        ' ************************************************************************************************************

        SETTINGS.WFSV.IsSuppressEvents = False

        ' Populate all controls 

        Refresh()

        ' Set only after the first Refresh, so that Refresh treats the screen as freshly opened.
        IsInitialised = True

    End Sub

    ''' <summary>
    ''' Filters are rebuilt on the first refresh, when the binder is dirty, or when
    ''' FILTER_PANEL_DATA fails validation against Fields. Otherwise the current filter values are
    ''' kept.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' *****************************************************************************************************************

            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' *****************************************************************************************************************

            If _dataBinder.Filters_IsValid = False OrElse (SpawnParameters.HasSpawnCallValue = False AndAlso Not IsInitialised) Then 'Filters have not had any visible setups

                ' Example: opened from the menu with no spawn value, IsInitialised is False and
                ' HasSpawnCallValue is False. The content stays hidden and the default tab is
                ' selected until the filters are applied.
                IsContentShowing = False

                Fields.Tabs.SelectDefaultTab(False)

            Else

                'If this screen was jumped to with a specification - set ToggleButton checked state, so the content panel does not collapse during a Refresh() call

                If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

                ' Example: jumped to with a visible filter value, IsFilterButtonClicked becomes
                ' True and the content shows at once. Otherwise the last value persists across
                ' refreshes.
                IsContentShowing = IsFilterButtonClicked

            End If

            ' Also switches the filter panel's collapse button between Visible and Hidden.
            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    ' The grid reloads only when the Grid tab is selected and the content is
                    ' showing. Any other tab reloads nothing here.
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            ' Runs after the grid reload, so any state it derives sees the reloaded data.
            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and the user setting asks
            ' for auto-collapse. Every other case expands it.
            If IsContentShowing AndAlso SETTINGS.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            ' Drawing resumes only at the end of the successful path.
            Fields.Tabs.ResumeDrawing()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(DATA_TYPE.APPLICATION_ERROR, nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region "View"
    ''' <summary>
    ''' Delegates to the View built in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

#End Region

#Region "KeyDown"
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' All key handling is forwarded to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Selection"

    ''' <summary>
    ''' Does nothing until Fields and its Tabs exist.
    ''' </summary>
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

    ''' <summary>
    ''' Focus the initial control, or the first filter if no initial control is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        ' An explicit InitialControl takes priority over the first filter.
        If InitialControl IsNot Nothing Then

            InitialControl.Focus()
            InitialControl.Select()

        Else
            SelectFirstFilter()
        End If


    End Sub

    ''' <summary>
    ''' Moves through tab stops inside the content panel, including nested controls. Moving past the
    ''' last control wraps to the first.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()

        ' The first filter is found by tabbing forward from the collapse button inside the
        ' expanded filter panel.
        Dim expandedFilterPanel As Control = ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)

        expandedFilterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

#End Region

#Region "Display Panels"

    ''' <summary>
    ''' Exits without changes if the dock has no content panel. The collapse button is visible
    ''' exactly when the content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields

            Dim contentPanel As LayoutPanel = Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

            If contentPanel Is Nothing Then Exit Sub

            contentPanel.Visible = isVisible

            If isVisible Then

                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible

            Else

                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

            End If

        End With

    End Sub

#End Region

#Region "Properties"

#Region "Shadows"

    ''' <summary>
    ''' Typed as Object, so calls on it, such as SelectNextControl and ActiveControl, are
    ''' late-bound.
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
    ''' Shadows the base member so that callers get the screen-specific Fields type.
    ''' </summary>
    Friend ReadOnly Shadows Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

#End Region

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Identifies the cancel button only by its control name.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Holds three read-only flags that are fixed when the value is constructed.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoFilterSupplierIDFilter As Boolean
    Public ReadOnly Property HasNoFilterSupplierQuoteIDFilter As Boolean
    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoFilterSupplierIDFilter As Boolean, _
                   ByVal HasNoFilterSupplierQuoteIDFilter As Boolean, _
                   ByVal HasNoGridData As Boolean)

        Me.HasNoFilterSupplierIDFilter = HasNoFilterSupplierIDFilter
        Me.HasNoFilterSupplierQuoteIDFilter = HasNoFilterSupplierQuoteIDFilter
        Me.HasNoGridData = HasNoGridData

    End Sub

End Structure

End Namespace
