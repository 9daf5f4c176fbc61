' Configuration for the bonded stock movement history screen. It builds the screen's Fields,
' DataBinder, BusinessLogic, Controller and View, and holds the state they share. ShowScreen
' clears every cache and calls Refresh while IsInitialised is still False, which forces a full
' load; later Refresh calls reload only the data that is dirty or invalid. Refresh also decides
' whether the content panel is shown, based on filter validity and IsFilterButtonClicked, and
' whether the filter panel is collapsed. Errors are recorded with SetAbortAndClose and reported
' through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BondedStock.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Members"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Each part is created only when missing, so a repeated Initialise reuses the existing
    ''' objects. The spawn parameters, the initialised flag and the abort state are reset each time.
    ''' </summary>
    Public Overloads Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "BondedStock.Details"
        ScreenTitle = "Bonded Stock Movement History"

        Try
            ' Create the Fields collection
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            ' Create the DataBinder
            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            ' Create the BusinessLogic
            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' Create the Controller
            If _controller Is Nothing Then
                ' The Controller subscribes handlers on Fields and BusinessLogic in its
                ' constructor, so both must exist before it is created.
                _controller = New Controller(Me)
            End If

            ' Create the View or Designer
            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Select the MainTab
            Fields.Tabs.SelectDefaultTab()

            ' Initialise the View
            _view.Initialise()

        Catch sde As ScreenDataException
			SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(CloudStreet.WinForms.Constants.FatalErrorType.Unknown, Nothing, ex)
		Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
		End Try
    End Sub

#End Region

#Region "Screen Permissions"

    Public Overloads Overrides Sub ApplyInitialPermissions()
        With Fields
			.MainTab.ControlPermissions.ApplyPermissionType()
			.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The caches and the grid are cleared while WFSV.IsSuppressEvents is set. Refresh then runs
    ''' before IsInitialised becomes True, so every data section is reloaded rather than reused.
    ''' </summary>
    Public Overloads Overrides Sub ShowScreen()
		Fields.Tabs.SuspendDrawing()
		WFSV.IsSuppressEvents = True

		SCREENDATA.CacheItem = Nothing
		FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()

		WFSV.IsSuppressEvents = False
		Refresh()
        ' Initial control values are applied only after the first Refresh has run.
        _dataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overloads Overrides Sub Refresh()

        Try
            ' Suspend drawing of the tabs so that nothing is shown until all data is complete.
            Fields.Tabs.SuspendDrawing()

            ' Get the screen data
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                ' Reloads when the screen is still starting, the binder is dirty, or the cached
                ' screen data is invalid. The filter block below uses the same test.
                _dataBinder.RefreshControls()
            End If

            ' Get the main filter data
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Content is shown only when the filters validate and the flag is set. Because
            ' IsFilterButtonClicked starts True, valid initial filters show results at once, while
            ' invalid ones also send the screen back to the default tab.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If
            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    If IsContentShowing Then
                        ' The grid is loaded only for the Main tab and only while content is
                        ' visible.
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
            End Select

            ' Update screen to match selected filters
            Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

            ' Reset scrollbars 
            ' -  Note this only works when called from .Refresh() due to (I assume) the resume updating of windows API.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' Select the first control.
            SelectInitialControl()

            ' Refresh the menu items if they are being used.
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' Auto Collapse the filter panel
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                ' The filter panel collapses only when content is showing and auto-collapse is on.
                ' In every other case it is expanded.
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            ' Resume drawing of the tabs.
            Fields.Tabs.ResumeDrawing()

        Catch sde As ScreenDataException
            SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CloudStreet.WinForms.Constants.FatalErrorType.Unknown, Nothing, ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overloads Overrides Function GetScreenView() As Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overloads Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overloads Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub
    Public Overloads Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub
#End Region

#Region "Interface Members"

    Public Overloads Overrides Sub SelectInitialControl()
        If (InitialControl IsNot Nothing) Then
            ' Select Initial Control if set
            InitialControl.Focus()
            InitialControl.Select()
        Else
            ' Otherwise select first filter
            SelectFirstFilter()
        End If
    End Sub

#End Region

#Region "Private Methods"
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves focus among tab stops inside nested containers, wrapping from the last control
        ' back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstFilter()
        ' Starting from the collapse button, finds the next tab-stop control in the expanded
        ' filter panel, which is treated as the first filter.
        CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' If there is no content panel, nothing changes. Otherwise the collapse button is usable only
    ''' while the content is visible, so the filter panel cannot be collapsed over a hidden content
    ''' area.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields

            ' Get content panel
            Dim panel As Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            If panel Is Nothing Then Exit Sub

            CType(panel, Control).Visible = isVisible

            ' Set screen button states

            ' - Set correct filter collapse state
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

        End With
    End Sub

#End Region

#Region "Properties Declaration"
    Public Property IsInitialised As Boolean = False

    ''' <summary>
    ''' Because the default is True, a screen opened with valid filters shows its results without
    ''' pressing Filter. ClearFilterButton_Click and filter changes after start-up set it to False.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True ' This is a flag variable to indicate if the user wants to initially have the content filters hidden or not.

    Public Property SpawnParameters As SpawnParameters ' Holds spawn parameters.

    ''' <summary>
    ''' Declared without a type, so callers receive the content panel as Object.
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
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Reads the Name of the content panel's active control directly, so an active control
            ' must exist when this is read.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

End Class
End Namespace
