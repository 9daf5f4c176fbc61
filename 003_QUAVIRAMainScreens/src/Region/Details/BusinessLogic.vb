' Handles user actions on a region details screen: opening the region editor as a dialog,
' reopening this same screen with region filter values, keeping four cascading region combo boxes
' and a free-text search box consistent, and recomputing button states. All work goes through the
' Configuration passed to the constructor, which supplies the fields, data binder, custom hooks,
' refresh and abort handling. Each combo or search change follows one sequence: gate the Filter
' button on filter validity, clear conflicting filters, reload the child list, drop the grid
' cache, hide the content, run the custom hook, then call RefreshState. KeyDown, the filter
' handlers and RefreshState turn exceptions into an abort on the configuration and report it from
' their Finally block.
Imports CloudStreet
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids

Namespace Region.Details
    ''' <summary>
    ''' Screen logic object that acts only through the shared configuration and keeps the last State
    ''' computed by RefreshState.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration; every handler reads and writes its fields, flags and
        ''' CustomMethodResult, so handlers see each other's changes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Properties"
        ''' <summary>
        ''' Assigned only in RefreshState, so it stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Exposes the State from the most recent RefreshState call; it is not recomputed when
        ''' read.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Only stores the configuration; the fields it points to must already exist before any
        ''' handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Control Event Wire Ups"

#Region "Control Events"
#End Region

#End Region

#Region "Other Wire Ups"

        ''' <summary>
        ''' Opens the region editor as a dialog for a new region, then decides between a refresh and
        ''' refocusing the filters. On Cancel with HasRowVersionValidation both If blocks run, so
        ''' the screen refreshes and the first filter is selected.
        ''' </summary>
        Public Sub ADDREGIONBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult
                Dim spawnParameters As New Screens.Region.Editor.SpawnParameters
                ' The editor receives the current ParentRegionIDFilter value; this is the only
                ' value set on its spawn parameters here.
                spawnParameters.ParentRegionID = _cfg.Fields.ParentRegionIDFilter
                result = App.MainForm.OpenDialog(GetType(Screens.Region.Editor.Configuration), spawnParameters)
                ' Refreshes unless the dialog was plainly cancelled. For example, OK refreshes;
                ' Cancel without row-version validation does not.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
                If result.Result = DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Lets a custom pre-navigation hook veto the navigation before the screen is reopened with
        ''' the current combo values as filters.
        ''' </summary>
        Public Sub EDITNAVIGATEBACKBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The hook result is stored on the shared CustomMethodResult, replacing
                    ' whatever an earlier handler left there.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EDITNAVIGATEBACKBUTTON_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        ' A failed hook stops the navigation. Its message is shown only when
                        ' HasMessage is set.
                        Return
                    End If
                Catch ex As Exception
                    ' A hook that throws is logged, and navigation is abandoned without aborting
                    ' the screen.
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
                Dim params As New SpawnParameters
                params.ContinentRegionID = _cfg.Fields.ContinentRegionIDFilterComboBox.SelectedValue
                params.CountryRegionID = _cfg.Fields.CountryRegionIDFilterComboBox.SelectedValue
                params.RegionRegionID = _cfg.Fields.RegionRegionIDFilterComboBox.SelectedValue
                params.SubRegionRegionID = _cfg.Fields.SubRegionRegionIDFilterComboBox.SelectedValue
                ' Opens another screen of this same Configuration type. Its spawn parameters carry
                ' the four combo values as they are at this moment.
                App.MainForm.OpenScreen(GetType(Configuration), params, False)
            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. F11 and Alt+C are swallowed, F4 highlights the expand
        ''' or collapse button, and Alt+F and Alt+L run Filter and Clear. Any other key falls
        ''' through with nothing done.
        ''' </summary>
        Public Sub [KeyDown](e As KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F11 Then
                        Return
                    End If

                    ' Comparison binds tighter than And, so this reads as e.Alt And (e.KeyCode =
                    ' Keys.C).
                    If e.Alt And e.KeyCode = Keys.C Then
                        Return
                    End If

                    'F4 / Alt+F / Alt+L filter panel buttons as necessary
                    If e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights Expand. Otherwise it highlights Collapse.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F runs the filter only when the Filter button has Edit permission.
                        ' Without it the key is still consumed by the Return below.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' The handler is called with Nothing arguments; FilterButton_Click
                            ' does not read its sender or event args.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L clears the filters only when the Clear button has Edit permission.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' Screen data errors pass their own type, message and user text to the abort. Any
                ' other exception is wrapped as ErrorTypes.Exception.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                ' Runs after either catch, or after a normal exit, and reports only when the abort
                ' flag is set.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Makes sure the grid is initialised. It then rebinds only when the screen is not yet
        ''' initialised, the grid is dirty, or the grid data is no longer valid. After a rebind the
        ''' grid's dependency permission is raised to Edit.
        ''' </summary>
        Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' Early exit needs all three conditions. For example, an initialised screen with a
            ' clean grid and valid data skips the rebind.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then
                Return
            End If
            Me._cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by name string; unrecognised names do nothing. Both known
        ''' buttons ignore rows whose RegionID cell is Nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    ' Drills down by opening another instance of this screen. The row's four
                    ' region level columns become its filters.
                    Case "GRID_VIEWCHILDREGIONBUTTON"
                        If row.Value(.Grid_Columns.RegionID) Is Nothing Then Return
                        Dim linkParams As New SpawnParameters
                        linkParams.ContinentRegionID = row.Value(.Grid_Columns.ContinentRegionID)
                        linkParams.CountryRegionID = row.Value(.Grid_Columns.CountryRegionID)
                        linkParams.RegionRegionID = row.Value(.Grid_Columns.RegionRegionID)
                        linkParams.SubRegionRegionID = row.Value(.Grid_Columns.SubRegionRegionID)
                        App.MainForm.OpenScreen(GetType(Configuration), linkParams, False)
                    ' Opens the editor for the row's region with the same refresh rule as adding.
                    ' Unlike adding, a cancel does not refocus the filters.
                    Case "GRID_EDITREGIONBUTTON"
                        If row.Value(.Grid_Columns.RegionID) Is Nothing Then Return
                        Dim editParams = New Screens.Region.Editor.SpawnParameters
                        editParams.RegionID = row.Value(.Grid_Columns.RegionID)
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Region.Editor.Configuration), editParams)
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            'Row double-click is treated as edit unless invalid or edit is a data action
            With _cfg.Fields
                ' Trace: Edit permission opens the editor; ReadOnly opens it only when the button
                ' is neither a data action nor modal; any other permission, such as Disabled,
                ' ignores the double-click.
                If (_cfg.Fields.Grid_Columns.EditRegionButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit) OrElse
                    (_cfg.Fields.Grid_Columns.EditRegionButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso
                    Not _cfg.Fields.Grid_Columns.EditRegionButton.IsDataAction AndAlso Not _cfg.Fields.Grid_Columns.EditRegionButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITREGIONBUTTON", row)
                End If
            End With
        End Sub
#End Region

#Region "Filter Panel Events"
        ''' <summary>
        ''' Drops the cached grid data so the refresh that follows has no cached result, and marks
        ''' that the user asked for a filter.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets every filter input and the spawn parameters, so values the screen was opened with
        ''' stop applying. The filter-clicked flag is cleared before the refresh.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters replaces the opening parameters, which would otherwise
                ' still carry the earlier region IDs.
                _cfg.SpawnParameters = New SpawnParameters
                .ContinentRegionIDFilterComboBox.SelectedValue = Nothing
                .CountryRegionIDFilterComboBox.SelectedValue = Nothing
                .RegionRegionIDFilterComboBox.SelectedValue = Nothing
                .SubRegionRegionIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                .ParentRegionIDFilter = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus into the content panel, starting from its
        ''' first child control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' DirectCast requires the content panel to be a TableLayoutPanel, and Controls(0)
            ' requires it to have at least one control; otherwise this throws.
            Me._cfg.SelectNextControl(DirectCast(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus back on the first filter.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Top of the region cascade: a continent choice clears the search text, empties the
        ''' country combo, and reloads the country list for that continent. Clearing the continent
        ''' leaves the country combo empty and read-only.
        ''' </summary>
        Public Sub ContinentRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        ' The Filter button is gated through ModalPermissionType on whether the
                        ' whole filter set is valid, checked before any values below are changed.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Combo filters and the search text exclude each other: picking a value clears
                    ' the text, and the text handler clears the combos.
                    If .ContinentRegionIDFilterComboBox.SelectedValue.HasValue Then
                        .DBSearchTextFilterTextBox.Value = Nothing
                    End If
                    ' The child selection is emptied before its list is replaced, so a country
                    ' from a previously chosen continent cannot stay selected.
                    .CountryRegionIDFilterComboBox.SelectedValue = New Nullable(Of Int32)

                    'CountryRegionIDFilterComboBox
                    If .ContinentRegionIDFilterComboBox.SelectedValue.HasValue Then
                        ' The list is fetched keyed by the chosen continent ID, with 3 as the
                        ' second argument; the country, region and sub-region levels pass 3, 4 and
                        ' 5.
                        FILTER_PANEL_DATA.CountryRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.ContinentRegionIDFilterComboBox.SelectedValue, 3)
                        If Not FILTER_PANEL_DATA.CountryRegionID_CACHEITEM.Success Then
                            ' A failed fetch becomes a ScreenDataException, which the catch below
                            ' turns into an abort and close.
                            Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CountryRegionID_CACHEITEM)
                        End If
                        ' The suppression flag is raised only for the duration of Initialize and
                        ' lowered straight after.
                        WFSV.IsSuppressEvents = True
                        .CountryRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CountryRegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)
                        WFSV.IsSuppressEvents = False
                        .CountryRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    Else
                        .CountryRegionIDFilterComboBox.Clear()
                        .CountryRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                    End If

                    ' Any filter change invalidates the grid data. The content is hidden and the
                    ' filter-clicked flag cleared only once the screen is initialised, so changes
                    ' made while the screen is still setting up leave the content as it is.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' The custom hook runs after the built-in cascade. A screen data exception it
                    ' reports is rethrown into the abort path; otherwise its message, if any, is
                    ' shown.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ContinentRegionIDFilterComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    ' The grid cache is now Nothing, so the recomputed state has an invalid grid,
                    ' and Add and Navigate Back end up disabled until the user filters again.
                    Me.RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence one level down: a country choice clears the search text, resets the region
        ''' combo and loads regions for that country. Clearing the country makes the region combo
        ''' empty and read-only.
        ''' </summary>
        Public Sub CountryRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    If .CountryRegionIDFilterComboBox.SelectedValue.HasValue Then
                        .DBSearchTextFilterTextBox.Value = Nothing
                    End If
                    .RegionRegionIDFilterComboBox.SelectedValue = New Nullable(Of Int32)

                    'RegionRegionIDFilterComboBox
                    If .CountryRegionIDFilterComboBox.SelectedValue.HasValue Then
                        ' Regions are fetched for the chosen country with 4 as the second
                        ' argument.
                        FILTER_PANEL_DATA.RegionRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.CountryRegionIDFilterComboBox.SelectedValue, 4)
                        If Not FILTER_PANEL_DATA.RegionRegionID_CACHEITEM.Success Then
                            Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.RegionRegionID_CACHEITEM)
                        End If
                        WFSV.IsSuppressEvents = True
                        .RegionRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RegionRegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)
                        WFSV.IsSuppressEvents = False
                        .RegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    Else
                        .RegionRegionIDFilterComboBox.Clear()
                        .RegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    _cfg.CustomMethodResult = _cfg.CustomMethods.CountryRegionIDFilterComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    Me.RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence for the region level: a region choice resets the sub-region combo and
        ''' loads sub-regions for that region. Clearing the region makes the sub-region combo empty
        ''' and read-only.
        ''' </summary>
        Public Sub RegionRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    If .RegionRegionIDFilterComboBox.SelectedValue.HasValue Then
                        .DBSearchTextFilterTextBox.Value = Nothing
                    End If
                    .SubRegionRegionIDFilterComboBox.SelectedValue = New Nullable(Of Int32)

                    'SubRegionRegionIDFilterComboBox
                    If .RegionRegionIDFilterComboBox.SelectedValue.HasValue Then
                        ' Sub-regions are fetched for the chosen region with 5 as the second
                        ' argument.
                        FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.RegionRegionIDFilterComboBox.SelectedValue, 5)
                        If Not FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM.Success Then
                            Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM)
                        End If
                        WFSV.IsSuppressEvents = True
                        .SubRegionRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)
                        WFSV.IsSuppressEvents = False
                        .SubRegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    Else
                        .SubRegionRegionIDFilterComboBox.Clear()
                        .SubRegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    _cfg.CustomMethodResult = _cfg.CustomMethods.RegionRegionIDFilterComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    Me.RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Leaf of the cascade: no child combo to reset or load, so only the shared validity,
        ''' search-text, grid-cache, hook and state steps run.
        ''' </summary>
        Public Sub SubRegionRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    If .SubRegionRegionIDFilterComboBox.SelectedValue.HasValue Then
                        .DBSearchTextFilterTextBox.Value = Nothing
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SubRegionRegionIDFilterComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    Me.RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Typing search text clears all four region combos and ParentRegionIDFilter. When the text
        ''' becomes Nothing, the combos are left as they are. The shared invalidate, hook and state
        ''' steps then run as in the combo handlers.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Validity is taken before the combos are cleared below, so it reflects the
                    ' filter values as they were when the text changed.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
                        .ContinentRegionIDFilterComboBox.SelectedValue = Nothing
                    End If
                    If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
                        .CountryRegionIDFilterComboBox.SelectedValue = Nothing
                    End If
                    If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
                        .RegionRegionIDFilterComboBox.SelectedValue = Nothing
                    End If
                    If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
                        .SubRegionRegionIDFilterComboBox.SelectedValue = Nothing
                    End If
                    If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
                        ' ParentRegionIDFilter is cleared too, so a text search is not limited to
                        ' the parent region that the Add button passes to the editor.
                        .ParentRegionIDFilter = Nothing
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    _cfg.CustomMethodResult = _cfg.CustomMethods.DBSearchTextFilterTextBox_TextChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    Me.RefreshState()
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Other Methods"
        ''' <summary>
        ''' Builds a State from three flags: whether the grid cache is empty, and the ExactMatch
        ''' results of CanAddChildRegion and of CanNavBack against False. RefreshState reads them as
        ''' HasInvalidGrid, NotCanAddChildRegion and NotCanNavBack.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing,
                                 QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.CanAddChildRegion, False),
                                 QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.CanNavBack, False)
                                 )
            End With
        End Function

        ''' <summary>
        ''' Recomputes the State, then resets, sets and applies the permissions of the state-driven
        ''' controls in that order. The reset comes first so the Disabled values set below reflect
        ''' only the current State.
        ''' </summary>
        Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = Me.GetState()

                    'Reset state of triggered controls
                    .MainTab.ControlPermissions.ResetState()
                    .AddRegionButton.ControlPermissions.ResetState()
                    .EditNavigateBackButton.ControlPermissions.ResetState()

                    'Do custom state handling here
                    If _currentState.HasInvalidGrid Then
                        ' Each rule can only disable, so the buttons need every condition false to
                        ' keep their reset permission. For example, a loaded grid with CanNavBack
                        ' exactly False still disables Navigate Back.
                        .AddRegionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If _currentState.NotCanAddChildRegion Then
                        .AddRegionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If _currentState.HasInvalidGrid Then
                        .EditNavigateBackButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If _currentState.NotCanNavBack Then
                        .EditNavigateBackButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    'Refresh state of triggered controls - add new lines here for all triggered controls
                    .AddRegionButton.ControlPermissions.ApplyPermissionType()
                    .EditNavigateBackButton.ControlPermissions.ApplyPermissionType()

                    ' MainTab was reset above and is re-applied last, although no rule here sets
                    ' its state.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

    End Class

End Namespace
