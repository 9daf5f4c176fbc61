' Drives the "ContactLog.List" screen. Initialise builds the Fields, DataBinder, BusinessLogic,
' Controller and View, each given this configuration, and keeps any already built for later calls.
' ShowScreen clears cached filter panel items and grid data, then calls Refresh and marks the
' screen initialised. Refresh decides from filter validity, the spawn parameters and the filter
' button state whether the content panel shows, and loads the grid only when it does. Errors in
' Initialise and Refresh become an abort-and-close state, which is reported to the main form as a
' critical error.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures


Namespace ContactLog.List

    Partial Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Class Variables"

        ''' <summary>
        ''' The four helper objects are created lazily in Initialise and reused if Initialise runs
        ''' again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region


#Region "Public Properties"

        ''' <summary>
        ''' Stays False until ShowScreen finishes. Refresh reads it to decide whether to reload the
        ''' main filters and whether a spawn call value is needed before content can show.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Nothing here sets this back to False. Once set, Refresh keeps showing content while the
        ''' filters stay valid.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        ''' <summary>
        ''' The spawn parameters set before the screen was initialised
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Internal Properties"

        Friend ReadOnly Property Screen As Object
            Get
                ' The result is typed as Object, so calls made through Screen, such as
                ' ActiveControl and SelectNextControl, are resolved at run time.
                Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                Return Me._fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The spawn parameters are stored first, because Refresh reads them later to decide
        ''' whether content is visible.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
            Me.SpawnParameters = spawnParams

            ' Resetting this flag makes the next Refresh behave as a first show: the main filters
            ' are reloaded, and content is hidden unless a spawn call value exists.
            Me.IsInitialised = False

            ' Clears any earlier abort state, so the Finally block reacts only to failures raised
            ' during this call.
            Me.ClearAbortAndClose()

            Me.ScreenName = "ContactLog.List"
            Me.ScreenTitle = "All Log Items"

            Try

                If MyBase._fields Is Nothing Then Me._fields = New Fields(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)

                If _view Is Nothing Then _view = New View(Me)

                ' Select the first tab by default
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own error type and messages on. Any other
                ' exception is reported with the fixed code 19.
                Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                Me.SetAbortAndClose(19, , ex)

            Finally
                ' Runs whether or not an exception occurred, so a screen left in the abort state
                ' is always reported to the main form.
                If Me.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Applies the configured permission type to the add buttons, the grid tab and each filter
        ''' control.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
                .AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

                .AddedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .AddedDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .AddedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ContactLogStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ActionByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The matching ResumeDrawing call is made near the end of Refresh, which is called
            ' below.
            Me.Fields.Tabs.SuspendDrawing()

            ' Suppress events from globally changed controls
            WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Clear FilterPanelData
            FILTER_PANEL_DATA.AddedByUID_CACHEITEM = Nothing
            ' These caches are cleared while events are suppressed, so clearing them does not fire
            ' handlers on the globally changed controls.
            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ContactLogStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ActionByUID_CACHEITEM = Nothing

            ' Clear GridData ' Dont need GridData changes to be tracked
            Grid_DATA.CacheItem = Nothing

            ' Clear Grids to clear grid filters not saved in GridData
            Me.Fields.Grid.Clear()

            ' Stop suppressing events from globally changed controls
            WinForms.Settings.WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it treats this as a first show.
            Me.Refresh()

            Me.IsInitialised = True

        End Sub

        ''' <summary>
        ''' The main filters are reloaded when the screen is not yet initialised, when the binder is
        ''' dirty, or when the stored filter panel data fails validation. An initialised, clean
        ''' binder with valid data keeps the current filter values.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Only refresh main filters if they are not set or a default exists where the current value is null
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse
                   Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    Me._dataBinder.RefreshMainFilters()
                End If

                ' Content is hidden when the filters are invalid, or on a first show with no spawn
                ' call value. For example, opening the screen without spawn values leaves
                ' IsInitialised False, so the content stays hidden and the default tab is
                ' selected.
                If Me._dataBinder.Filters_IsValid = False OrElse
                   (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then

                    ' The filter parameters are not valid, hide the content panel
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)

                Else
                    ' If a spawn call has a VisibleFilter=1 then the filter button must be clicked
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        Me.IsFilterButtonClicked = True
                    End If
                    ' Otherwise the content shows only after the filter button has been clicked,
                    ' or when a VisibleFilter spawn value forces the click.
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                Me.SetContentPanelVisibility(Me.IsContentShowing)

                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"

                        ' Only call RefreshGrids_GridTab() if FilterButton has been clicked or the filters are valid
                        If Me.IsContentShowing Then
                            ' The grid is loaded only when the Grid tab is selected and the
                            ' content panel is visible, so hidden content causes no data load.
                            Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
                Me._businessLogic.RefreshState()
                Me.SelectInitialControl()

                ' The menu items are refreshed only when the RENNONOR flag asks for it.
                If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()


                ' Handle collapsing the filter panel
                If Me.IsContentShowing AndAlso WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                ' Uses the same error mapping as Initialise.
                Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                Me.SetAbortAndClose(19,, ex)

            Finally
                If Me.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' _view is created in Initialise, so Initialise must run before this is called.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' A configured InitialControl takes priority. Without one, focus moves to the first filter
        ''' after the collapse button.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                ' Handle focusing certain control on entry to filter panel
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Setting wrap to True makes tabbing past the last tab stop return to the first one within
        ''' the content panel.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

            ' This allows search loops to wrap (grabs the primary TabIndex control irrespective of the parent panel)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        ' Set focus on a specific control on entry to the filter panel
        Friend Sub SelectFirstFilter()

            ' Starts at the collapse button and moves forward with wrapping, so focus lands on the
            ' next tab stop in the expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).
                SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
            ' This allows search loops to wrap (grabs the primary TabIndex control irrespective of the parent panel)

        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)

            With Me.Fields
                ' The panel is looked up through the main form's dock. If it is not found, the
                ' method returns without changing the collapse button.
                Dim pnl = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)

                If pnl Is Nothing Then
                    Return
                End If

                pnl.Visible = isVisible

                'set the collapse button so it isn't available until the data is loaded
                If isVisible Then
                    ' The collapse button is editable only while content is visible, and invisible
                    ' otherwise.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If

            End With

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds two immutable flags, set once through the constructor, about whether a client or
    ''' supplier filter is missing.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property HasNoClientIDFilter As Boolean
        Public ReadOnly Property HasNoSupplierIDFilter As Boolean

        Public Sub New(HasNoClientIDFilter As Boolean, HasNoSupplierIDFilter As Boolean)
            Me.HasNoClientIDFilter = HasNoClientIDFilter
            Me.HasNoSupplierIDFilter = HasNoSupplierIDFilter
        End Sub
    End Structure

End Namespace
