' Runs a retail stock list screen. Initialise creates the fields, data binder, business logic,
' controller and view once, passing each this configuration, then selects the default tab and
' initialises the view. ShowScreen clears the cached filter items and both grids with events
' suppressed, then calls Refresh and marks the screen initialised. Refresh reloads the main
' filters when needed, decides whether the content shows, refreshes only the selected tab's grids,
' and resets the filter panel and focus. Failures in Initialise or Refresh set the abort state,
' and the main form is then told of a critical error.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Panels
Imports System.Windows.Forms

Namespace Movement_RetailStock.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View

    Private _dataBinder As DataBinder

    Private _businessLogic As BusinessLogic

    Private _controller As Controller

    ''' <summary>
    ''' Stays False until ShowScreen has finished its first Refresh, so that Refresh always reloads
    ''' the main filters on first show.
    ''' </summary>
    Property IsInitialised As Boolean = False

    ''' <summary>
    ''' Defaults to True, so valid filters show the content without a further click.
    ''' </summary>
    Property IsFilterButtonClicked As Boolean = True

    Property SpawnParameters As SpawnParameters


    ''' <summary>
    ''' IsInitialised and the abort state are reset on every call, but collaborators that already
    ''' exist are kept and reused when the screen is initialised again.
    ''' </summary>
    Overloads Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        MyBase.ClearAbortAndClose()
        MyBase.ScreenName = "Movement_RetailStock.Details"
        MyBase.ScreenTitle = "Retail Stock List"
        Try
            If _fields Is Nothing Then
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

            Fields.Tabs.SelectDefaultTab()

            _view.Initialise()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ErrorType.Undefined, Nothing, ex)
        Finally
            ' Checks the abort flag after either path, so an abort set by a catch block, or
            ' already set before, is reported to the main form.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the permission type of each export button, tab and filter control one by one; a
    ''' control added to Fields only gets its permissions if a line is added here.
    ''' </summary>
    Overloads Overrides Sub ApplyInitialPermissions()
        With Fields
            .ExportReportButton.ControlPermissions.ApplyPermissionType()
            .ExportCategorisedReportButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .CategorisedTab.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SearchRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .ProductTagIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductVarietyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ColourIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .VintageFilterTextBox.ControlPermissions.ApplyPermissionType()
            .MinProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
            .MaxProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
            .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .HasStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Tab drawing is suspended and events are suppressed while caches and grids are cleared, so
    ''' the clearing does not trigger handlers; the Refresh below resumes drawing if it completes
    ''' normally.
    ''' </summary>
    Overloads Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        Settings.WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SearchRegionID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTagID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductVarietyID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ColourID_CACHEITEM = Nothing


        ' Both grids lose their cache item and rows, so nothing from an earlier showing remains
        ' before Refresh fills the selected tab.
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        CategorisedGrid_DATA.CacheItem = Nothing
        Fields.CategorisedGrid.Clear()

        ' Events are switched back on before Refresh, so changes made during the refresh raise
        ' their handlers.
        Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh always calls RefreshMainFilters.
        Refresh()
        IsInitialised = True
    End Sub

    Overloads Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()
            ' Filters are reloaded unless the screen is initialised, the binder is not dirty and
            ' the filter panel data is valid. For example, initialised, clean and valid skips the
            ' reload, while a dirty binder or an invalid panel forces it.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If
            ' Invalid filters always hide the content and return to the default tab, whatever
            ' IsFilterButtonClicked holds.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            'show the content
            SetContentPanelVisibility(IsContentShowing)

            'refresh the selected tab (hidden tabs won't be refreshed)
            Select Case Fields.Tabs.SelectedTab
                ' Only the selected tab is refreshed, and only while content is showing; both
                ' refresh calls receive Nothing for their two arguments.
                Case "Grid"
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                Case "Categorised"
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_CategorisedTab(Nothing, Nothing)
                    End If
            End Select

            'reset filter scroll bar position to top
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            'show or hide controls depending on current state
            _businessLogic.RefreshState()

            ' Focus is set after RefreshState, so it lands on controls in their final shown or
            ' hidden state.
            SelectInitialControl()

            'refresh menu count if edit
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            'auto collapse filters if settings set and filters are valid
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            ' Reached only when no exception occurs, so an aborted refresh leaves tab drawing
            ' suspended.
            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ErrorType.Undefined, Nothing, ex)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Overloads Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Overloads Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Guards against Fields or Tabs not yet existing, for example before Initialise has run.
    ''' </summary>
    Overloads Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Overloads Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' InitialControl takes precedence; without it, focus falls back to the first filter control.
    ''' </summary>
    Overloads Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.[Select]()
        Else
            SelectFirstFilter()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Uses the WinForms SelectNextControl on the content panel with tabStopOnly, nested and
        ' wrap all True, so hidden nesting is searched and the search wraps at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button inside the expanded filter panel, so focus moves to the
        ' next tab stop after that button and wraps if none follows.
        CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' If the content panel cannot be found, nothing changes, including the collapse button's
    ''' permission.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim PANEL = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            If PANEL Is Nothing Then
                Exit Sub
            End If
            ' The collapse button's modal permission follows visibility: Edit while content is
            ' shown, Read while it is hidden.
            PANEL.Visible = isVisible
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Read
            End If
        End With
    End Sub

    ''' <summary>
    ''' Looks up the content panel in the screen window on every access, while
    ''' SetContentPanelVisibility finds it through the main form's screen dock.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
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

    ''' <summary>
    ''' True when the content panel's active control is named "CancelButton"; it compares the name
    ''' only, not the control's type.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

End Class

''' <summary>
''' Holds one read-only flag, which can only be set through the constructor.
''' </summary>
Public Structure State
    ReadOnly Property HasInvalidGrid As Boolean

    Sub New(ByVal HasInvalidGrid As Boolean)
        Me.HasInvalidGrid = HasInvalidGrid
    End Sub
End Structure
End Namespace
