Imports CloudStreet
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Helpers
Imports System.ComponentModel
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls.Grids
Imports System.Windows.Forms

Namespace PickList.List

    ''' <summary>
    ''' Screen logic for the pick list list: filter handling, the reference super filter lock, grid
    ''' refresh, export and the navigation to the editor and details screens.
    ''' </summary>
    Public Class BusinessLogic

#Region "Variables and Properties"

        Private ReadOnly _cfg As Configuration
        Private _currentState As State

        ''' <summary>
        ''' True while the reference filter holds a value. The lock fields below hold the other
        ''' filters' values from the moment it became active, for restoring afterwards.
        ''' </summary>
        Private _isPickListRefSuperFilterActive As Boolean

        Private _FromLocationIDLockValue As System.Nullable(Of Integer)
        Private _ToLocationIDLockValue As System.Nullable(Of Integer)
        Private _DateFromLockValue As System.Nullable(Of Date)
        Private _DateToLockValue As System.Nullable(Of Date)
        Private _IsUnconfirmedLockValue As Boolean

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Methods"

#Region "Constructors"

        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#Region "Event Wireups"

        Public Sub ADDPICKLISTBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                'Show the Pick List Editor
                Dim spawnParameters As New Screens.PickList.Editor.SpawnParameters()
                Dim result = App.MainForm.OpenDialog(GetType(Screens.PickList.Editor.Configuration), spawnParameters)

                'Transform the fields to the Pick List Editor Fields, so that the Pick List ID can be read
                Dim pickListEditorFields = CType(result.Fields, Screens.PickList.Editor.Fields)

                ' Not applies to the whole comparison here, so this means the result was not
                ' Cancel. A dialog closed any other way without creating a pick list leaves
                ' PickListID Nothing and opens nothing.
                If Not result.Result = DialogResult.Cancel AndAlso pickListEditorFields.PickListID IsNot Nothing Then
                    'If not cancelled and a Pick List has been created (which would have a valid PickListID), open the Pick List Details screen
                    MainForm.OpenScreen(GetType(Screens.PickList.Details.Configuration), New Screens.PickList.Details.SpawnParameters() With {.PickListID = pickListEditorFields.PickListID}, False)
                End If

            End With

        End Sub

        Public Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Try

                    ' The report takes the current control values. Any change to them since the
                    ' last Filter has already disabled this button.
                    Dim report As New QUAVIRA.Common.Reports.PickList.Excel.Report(.PickListRefFilterTextBox.Value, .FromLocationIDFilterComboBox.SelectedValue, .ToLocationIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .IsUnconfirmedFilterCheckBox.IsChecked)
                    Dim helper As New CloudStreet.Reporting.Helpers.ReportHelper(report)

                    ' A False result means the workbook could not be opened. The helper's
                    ' ErrorMessage is shown instead.
                    If Not helper.OpenAsExcel() Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(helper.ErrorMessage)
                    End If

                Catch ex As CacheItemException

                    ' Only CacheItemException shows the user a message. Other exceptions are
                    ' logged without any message.
                    MainForm.LogCustomMethodException(ex)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)

                End Try

            End With

        End Sub

        Public Sub KeyDown(ByVal e As KeyEventArgs)

            ' F11 is ignored by this screen before any handling starts.
            If e.KeyCode = Keys.F11 Then Exit Sub

            Try
                With _cfg

                    ' Alt+C is left unhandled by this screen.
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub


                    If e.KeyCode = Keys.F4 Then

                        ' check if both filter and content panel are visible, if the filter panel is expanded we want
                        ' to collapse the panel and if the filter panel is collapsed but the content panel is expanded
                        ' we want to collapse the content panel an re-expand / show the filter panel
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub
                    End If

                    With .Fields
                        If e.Alt And e.KeyCode = Keys.F Then
                            ' The shortcut only works when the button itself is enabled. This
                            ' keeps it from getting round a disabled filter button.
                            If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                                .FilterPanelFilterButton.Select()
                                ' The handlers are called directly with Nothing arguments. They do
                                ' not use sender or e.
                                FilterButton_Click(Nothing, Nothing)
                            End If
                            Exit Sub
                        End If
                        If e.Alt And e.KeyCode = Keys.L Then
                            If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                                .FilterPanelClearButton.Select()
                                ClearFilterButton_Click(Nothing, Nothing)
                            End If
                            Exit Sub
                        End If

                    End With

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                ' A catch above may have set the abort flag. The critical error path runs here
                ' once for either exception type.
                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try


        End Sub

        Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' 19/06/07 Added IsInitialised condition.
            ' The Grid_DATA.IsValid check needs to get the data if _cfg.IsInitialised = False because the SuperFilters are being initially loaded.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then
                Exit Sub
            End If

            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled

        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' ONLY set the action for global or publicly declared actions on this screen.
                ' Otherwise the action/processing flow gets complicated.
                Select Case buttonName

                    Case "GRID_EDITPICKLISTBUTTON"

                        ' Rows with no PickListID are ignored rather than opening an empty details
                        ' screen.
                        If row(Fields.Grid_Columns.PickListID) Is Nothing Then Exit Sub

                        ' The grid button opens details with HasStock and IsNotZero set to True.
                        App.MainForm.OpenScreen(GetType(Screens.PickList.Details.Configuration),
                                                New Screens.PickList.Details.SpawnParameters() With {.HasStock = True, .IsNotZero = True, .PickListID = CType(row(Fields.Grid_Columns.PickListID), Integer?)})

                End Select

            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' This sub procedure can be used to explicitly set the double click action for the grid.
                If Fields.Grid_Columns.EditPickListButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse _
                    Fields.Grid_Columns.EditPickListButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.AllowedButIsDataActionOrModal AndAlso _
                    Not Fields.Grid_Columns.EditPickListButton.IsDataAction AndAlso _
                    Not Fields.Grid_Columns.EditPickListButton.ControlPermissions.IsModal Then

                    Grid_ButtonClick(sender, "GRID_EDITPICKLISTBUTTON", row)
                End If

            End With

        End Sub

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                Dim errors As New List(Of String)

                ' From Date cannot be after To Date
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
                    errors.Add("'From Date' cannot be after 'To Date'")
                End If

                If errors.Count > 0 Then

                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))

                Else

                    ' The cache is cleared so Refresh reloads the grid instead of reusing the
                    ' previous result.
                    Grid_DATA.CacheItem = Nothing
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()

                End If

            End With

        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' New spawn parameters stop the values the screen was opened with from being
                ' applied again on refresh.
                _cfg.SpawnParameters = New SpawnParameters
                ' The lock values are emptied before the reference box is cleared. If clearing it
                ' raises TextChanged, the restore then writes blanks instead of an old snapshot.
                ResetSuperFilterValues()

                .PickListRefFilterTextBox.Value = Nothing
                .FromLocationIDFilterComboBox.SelectedValue = Nothing
                .ToLocationIDFilterComboBox.SelectedValue = Nothing
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                ' This is set after the reference is cleared, so any restore from TextChanged
                ' cannot leave it False. The cleared default is checked.
                .IsUnconfirmedFilterCheckBox.IsChecked = True

                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()

            End With

        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            Dim content As TableLayoutPanel = CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel)

            ' After collapsing, focus moves to the first control of the content panel.
            _cfg.SelectNextControl(content.Controls(0), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' After expanding, focus returns to the first filter.
            _cfg.SelectFirstFilter()

        End Sub

        Public Sub PickListRefFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    ' This is the only condition that we are interested in; The filter populated (active) state.
                    If .PickListRefFilterTextBox.Value Is Nothing Then
                        ' When the reference is emptied, the filters get back the values saved
                        ' when it was first filled, and they are unlocked again.
                        _isPickListRefSuperFilterActive = False
                        ' These assignments can change the filters' values while their handlers
                        ' are wired. Each of those handlers clears the cache and refreshes state
                        ' again.
                        .FromLocationIDFilterComboBox.SelectedValue = _FromLocationIDLockValue
                        .ToLocationIDFilterComboBox.SelectedValue = _ToLocationIDLockValue
                        .DateFromFilterDatePicker.Value = _DateFromLockValue
                        .DateToFilterDatePicker.Value = _DateToLockValue
                        .IsUnconfirmedFilterCheckBox.IsChecked = _IsUnconfirmedLockValue

                        .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                        .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                        .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                        .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                        .IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' The snapshot is taken only when the reference goes from empty to filled.
                        ' Later keystrokes skip this block, so the saved values are not
                        ' overwritten by the cleared ones set below. Without the guard, emptying
                        ' the reference would restore blanks.
                        If Not _isPickListRefSuperFilterActive Then
                            _isPickListRefSuperFilterActive = True
                            _FromLocationIDLockValue = .FromLocationIDFilterComboBox.SelectedValue
                            _ToLocationIDLockValue = .ToLocationIDFilterComboBox.SelectedValue
                            _DateFromLockValue = .DateFromFilterDatePicker.Value
                            _DateToLockValue = .DateToFilterDatePicker.Value
                            ' This saves the user's own checkbox state before it is forced to
                            ' False below, so it can be put back when the reference is cleared.
                            _IsUnconfirmedLockValue = .IsUnconfirmedFilterCheckBox.IsChecked.Value

                            .FromLocationIDFilterComboBox.SelectedValue = Nothing
                            .ToLocationIDFilterComboBox.SelectedValue = Nothing
                            .DateFromFilterDatePicker.Value = Nothing
                            .DateToFilterDatePicker.Value = Nothing
                            ' While a reference is typed, the unconfirmed restriction is switched
                            ' off so it cannot narrow the reference search.
                            .IsUnconfirmedFilterCheckBox.IsChecked = False

                            .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Disabled
                            .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Disabled
                            .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Disabled
                            .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Disabled
                            .IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Disabled
                        End If
                    End If

                    ' Dropping the cache makes GetState report no grid data, so RefreshState
                    ' disables Export until Filter reloads the grid. This keeps the export from
                    ' running with filters that differ from the rows shown.
                    Grid_DATA.CacheItem = Nothing

                    ' While the screen is still initialising, these handlers can fire as controls
                    ' are filled. The filter-clicked flag and the content panel are then left as
                    ' they are.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Every filter change runs the same steps. The filter button is re-evaluated, the cached
        ''' grid is dropped, and Export is disabled until Filter is pressed.
        ''' </summary>
        Public Sub FromLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub ToLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsUnconfirmedFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' To prevent a permanent Ctrl+F (Filter Button) key press which would allow
                    ' a user to circumvent the Super filter's logic all that this section of
                    ' code does is to control the Ctrl+F enabled status of the toolbar's
                    ' filter button.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        ' Disabled because current Filters_IsValid is False
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If


                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub DateFromFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' If Date From is before the picker's minimum then clear it
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    ' Dates are shown as day/month/year in these messages.
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                    .DateFromFilterDatePicker.Value = Nothing
                    ' No exit because Date From needs to be checked against the higher range.
                End If

                ' Do NOT combine the above IF with the following IF because
                ' the object's value would have been potentially altered in the above step.

                ' If Date From is after the picker's maximum then clear it
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        Public Sub DateToFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' If Date To is before the picker's minimum then clear it
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                    .DateToFilterDatePicker.Value = Nothing
                    ' No exit because Date To needs to be checked against the higher range.
                End If

                ' Do NOT combine the above IF with the following IF because
                ' the object's value would have been potentially altered in the above step.

                ' If Date To is after the picker's maximum then clear it
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        Friend Sub ResetSuperFilterValues()
            ' Reset all the Super filter related variables to their original
            ' (Not-Modified) values.

            With _cfg.Fields

                _isPickListRefSuperFilterActive = False

                _FromLocationIDLockValue = Nothing
                _ToLocationIDLockValue = Nothing
                _DateFromLockValue = Nothing
                _DateToLockValue = Nothing
                ' Nothing assigned to a Boolean is False, so the saved unconfirmed state resets to
                ' unchecked.
                _IsUnconfirmedLockValue = Nothing

                ' All five filters are unlocked so none stays disabled after the super filter has
                ' been reset.
                .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled
                .IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Enabled

            End With

        End Sub

#End Region

#Region "State Functions"

        Protected Function GetState() As State

            With _cfg.Fields

                ' There is no grid data when the cache is Nothing or its Data is empty. Either
                ' case disables Export.
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _currentState = GetState()

                    ' Permissions are reset before the state rules are applied. A Disabled set on
                    ' an earlier call is dropped, and Export is enabled again once data exists.
                    .GridTab.ControlPermissions.ResetState()

                    .ExportReportButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    ' Apply runs last, so the state permission set just above takes effect in this
                    ' call.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(CloudStreet.Enum.AppErrorType.UnknownApplicationError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#End Region

    End Class

End Namespace
