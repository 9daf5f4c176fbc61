' Runs the till reconciliation list screen: filtering, the results grid, opening a reconciliation,
' adding a new one and exporting to Excel. CustomMethods checks the location and creates the new
' record, and BusinessLogic handles the screen events. They share the screen's Configuration.
' BusinessLogic reads the new ID that CustomMethods stores in Fields.NewTillReconciliationID, so
' PreNav must succeed before the details screen opens. Any filter change clears
' Grid_DATA.CacheItem and recalculates state, which hides export until a new search loads data.
' The Filter and Clear buttons reset the cache and call _cfg.Refresh.
Imports CloudStreet.Reporting.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Main.Screens.TillReconciliation.Details

Namespace TillReconciliation.List

''' <summary>
''' Screen-specific checks and actions that run before navigation. Each returns an
''' ICustomMethodResult, and the caller stops when Success is false.
''' </summary>
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' The shared screen configuration. PreNav reads the filter controls through it and writes the
    ''' new reconciliation ID back into it.
    ''' </summary>
    Dim _cfg As Configuration
    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Creates a till reconciliation for the chosen location. First it checks that a location is
    ''' selected. Then it refuses to continue while any existing reconciliation for that location is
    ''' still unconfirmed. Any data-layer failure comes back as a CustomMethodError.
    ''' </summary>
    Friend Function EditTillReconciliationButton_PreNav(ByVal sender As Object,
                                                        ByVal e As EventArgs) As ICustomMethodResult
        With _cfg.Fields

            ' --- Validation Section --- '

            If .LocationIDFilterComboBox.SelectedValue Is Nothing Then
                Return New CustomMethodValidation("Please select a Location before adding a new Till reconciliation.")
            End If

            ' Fetches the reconciliation list for the selected location only, with the first two
            ' arguments passed as Nothing.
            Dim tillReconciliationListResult As CacheItem = RENNONOR.DataLayer.TillReconciliation_List.Get(Nothing, Nothing, .LocationIDFilterComboBox.SelectedValue)
            ' A failed fetch stops the add, so a record is never created while the unconfirmed
            ' check could not run.
            If Not tillReconciliationListResult.Success Then
                Return New CustomMethodError(tillReconciliationListResult)
            End If

            ' Check if an unconfirmed reconciliation exists.
            If Not tillReconciliationListResult.IsEmpty Then
                ' Selects True for rows whose CONFIRMEDBYUID is null. FirstOrDefault returns
                ' False, the Boolean default, when every row is confirmed.
                Dim firstUnconfirmedTillReconciliation = (From rows In tillReconciliationListResult.Data
                                                          Where (rows.Field(Of Integer?)(Silos.TillReconciliation_List.Fields.CONFIRMEDBYUID) Is Nothing)
                                                          Select True).FirstOrDefault

                ' If an unconfirmed till reconciliation record exists, warn the user and don't let them create another one.
                If firstUnconfirmedTillReconciliation Then
                    ' A single unconfirmed row is enough to block the add. For example, one row
                    ' with a null CONFIRMEDBYUID among ten gives True here.
                    Return New CustomMethodValidation("There is an unconfirmed reconciliation for '" & .LocationIDFilterComboBox.SelectedText & "'. Please confirm this before creating a new one.")
                End If

            End If

            ' --- Action Section --- '

            Dim addResult = RENNONOR.DataLayer.TillReconciliation_Add.Execute(.LocationIDFilterComboBox.SelectedValue, Nothing)
            ' The ID is stored only when the add succeeded. On failure the error result stops the
            ' caller before it opens the details screen.
            If Not addResult.Success Then
                Return New CustomMethodError(addResult)
            End If

            ' The data layer's return value is kept on Fields for
            ' EDITTILLRECONCILIATIONBUTTON_Click, which passes it to the details screen.
            .NewTillReconciliationID = addResult.ReturnValue

        End With

        ' Reaching this point means the location was chosen, no unconfirmed record exists and the
        ' add succeeded.
        Return New CustomMethodSuccess()

    End Function

End Class

''' <summary>
''' Event handlers for the list screen. Every handler works through the shared Configuration, and
''' the export button's visibility follows the state that RefreshState calculates.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the last state calculated by RefreshState. It stays Nothing until RefreshState has run
    ''' once.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property
    Private _currentState As State

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Handles the add button. PreNav validates and creates the record, and the details screen
    ''' opens only if that succeeds.
    ''' </summary>
    Public Sub EDITTILLRECONCILIATIONBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            ' Call the SPAWN CUSTOM METHOD.
            Try
                ' Runs the custom method. A failed result shows its message, if it has one, and
                ' leaves the screen where it is.
                _cfg.CustomMethodResult = _cfg.CustomMethods.EditTillReconciliationButton_PreNav(sender, e)    ' Call the code in CustomMethods.vb.
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Exit Sub
                End If
            Catch ex As Exception
                ' An exception is logged and ends the click silently, so no screen opens with a
                ' stale or missing ID.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' Opens the details screen with the ID that PreNav just stored.
            App.MainForm.OpenScreen(GetType(Details.Configuration),
                                    New Details.SpawnParameters With {.TillReconciliationID = _cfg.Fields.NewTillReconciliationID})

        End With
    End Sub

    ''' <summary>
    ''' Builds the Excel report from the current location and date filters and opens it. If
    ''' OpenAsExcel returns False, the helper's error message is shown.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                Dim helper As New ReportHelper(
                    New Reports.TillReconciliation.Excel.Report(
                        .LocationIDFilterComboBox.SelectedValue,
                        .ReconciliationDateFromFilterDatePicker.Value,
                        .ReconciliationDateToFilterDatePicker.Value)
                )

                If Not helper.OpenAsExcel() Then
                    MessageBoxHelper.ShowOK(helper.ErrorMessage)
                End If

            Catch ex As CacheItemException
                ' This catch must come before the general one, because catch clauses are tried in
                ' order and Exception would also match a CacheItemException. It shows the
                ' exception's own user message rather than the raw text.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Exit Sub
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Handles keyboard shortcuts for the screen. F11 and Alt+C return at once without any handling
    ''' here. The code names F11 as reserved for maximising the app and says Alt+C is left alone so
    ''' SendKeys works.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                ' F11 is reserved for CloudStreet to toggle maximize app. Alt+C is not passed through for SendKeys() to work

                If e.KeyCode = Keys.F11 Then Exit Sub Else If e.Alt And e.KeyCode = Keys.C Then Exit Sub
                ' F4 only highlights a filter-panel button and never toggles the panel itself. A
                ' zero-width expanded filter column means the panel is collapsed, so the expand
                ' button is highlighted.
                If e.KeyCode = Keys.F4 Then
                    ' Decides which of the FilterPanel buttons should be highlighted when F4 is pressed.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                Else
                    ' The comparison binds before And, so this test means Alt is held and the key
                    ' is F. The shortcut does nothing unless the filter button is currently
                    ' Enabled.
                    If e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Calls the click handler directly with Nothing arguments, which that
                            ' handler never reads.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)    ' FILTER BUTTON: ACTION.
                        End If
                        Exit Sub
                    End If
                    ' Alt+L clears the filters. It follows the same permission check as Alt+F, so
                    ' a hidden or disabled clear button blocks the shortcut.
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)    ' CLEAR FILTER BUTTON: ACTION.
                        End If
                        Exit Sub
                    End If
                End If
            End With

        Catch rex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes its error type, parameter text and user message to the
            ' abort. The Finally block then closes the screen.
            _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, , rex.ParameterText, rex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            ' Runs after either catch, and also when the abort flag was already set before this
            ' handler ran.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the grid when its tab needs refreshing. The grid is initialised on first use. Data is
    ''' reloaded when the screen is not yet initialised, the grid is dirty or Grid_DATA is not
    ''' valid, and the grid is then enabled.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Handles grid button columns. Only the edit button name is acted on, and any other name does
    ''' nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields

            Select Case buttonName
                ' A row whose TillReconciliationID is Nothing is ignored. Otherwise the details
                ' screen opens for that row's ID.
                Case "GRID_EDITTILLRECONCILIATIONBUTTON"
                    ' Button column: EDITTILLRECONCILIATIONBUTTON.

                    If row.Value(Fields.Grid_Columns.TillReconciliationID) Is Nothing Then Exit Sub
                    App.MainForm.OpenScreen(GetType(Details.Configuration),
                                            New Details.SpawnParameters() With {.TillReconciliationID = row.Value(Fields.Grid_Columns.TillReconciliationID)})

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Treats a double-click as the edit button. That happens when the button is Enabled, or when
    ''' it is ControlDisro and neither IsDataAction nor IsModal is set. For example, ControlDisro
    ''' with IsModal true does nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            If Fields.Grid_Columns.EditTillReconciliationButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse
                (Fields.Grid_Columns.EditTillReconciliationButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ControlDisro AndAlso
                Not (Fields.Grid_Columns.EditTillReconciliationButton.IsDataAction OrElse
                     Fields.Grid_Columns.EditTillReconciliationButton.ControlPermissions.IsModal)) Then
                Grid_ButtonClick(sender, "GRID_EDITTILLRECONCILIATIONBUTTON", row)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the search. Each failed check adds a message, and all messages are shown together
    ''' before the handler stops.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            ' Add new validation rules here to confirm that all required criteria has been entered.
            Dim validationRules As New List(Of String)

            ' Compare both date range.
            If .ReconciliationDateFromFilterDatePicker.Value > .ReconciliationDateToFilterDatePicker.Value = True Then
                ' For example, From 10/03 and To 05/03 add this message, so neither the cache nor
                ' the flag is touched.
                validationRules.Add("'From Date' cannot be after 'To Date'")
            End If

            If validationRules.Count > 0 Then
                ' The messages are joined with newlines, so several failed checks appear in one
                ' dialog.
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationRules))
                Exit Sub
            End If

            ' The cache is cleared and the flag is set before Refresh, so the refresh loads fresh
            ' data for the filters as they now stand.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Resets the spawn parameters and every filter. The location is cleared and both dates become
    ''' RENNONOR.SysDate. The filter flag is cleared before the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            '-Clear all the Filters here

            .LocationIDFilterComboBox.SelectedValue = Nothing
            .ReconciliationDateFromFilterDatePicker.Value = RENNONOR.SysDate
            .ReconciliationDateToFilterDatePicker.Value = RENNONOR.SysDate

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus forward from the first control in the content
    ''' panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Any location change invalidates the current results. The filter button is shown only while
    ''' the filters are valid. The cached data is dropped, the content panel is hidden once the
    ''' screen is initialised, and state is recalculated.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' With the cache now Nothing, GetState reports no grid data, so the export button
                ' is hidden until the next search.
                RefreshState()
            End With

        Catch rex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, , rex.ParameterText, rex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same invalidation sequence as the location handler, for the 'From' date.
    ''' </summary>
    Public Sub ReconciliationDateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With

        Catch rex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, , rex.ParameterText, rex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same invalidation sequence as the location handler, for the 'To' date.
    ''' </summary>
    Public Sub ReconciliationDateToFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With

        Catch rex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, , rex.ParameterText, rex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When focus leaves the picker, a 'From' date outside its MinValue and MaxValue is reported to
    ''' the user and the value is cleared.
    ''' </summary>
    Public Sub ReconciliationDateFromFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            ' Checks if 'From Date' is outside of the available date range.
            If .ReconciliationDateFromFilterDatePicker.Value < .ReconciliationDateFromFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .ReconciliationDateFromFilterDatePicker.MinValue))
                .ReconciliationDateFromFilterDatePicker.Value = Nothing
            End If

            ' Checks if 'From Date' is outside of the available date range.
            If .ReconciliationDateFromFilterDatePicker.Value > .ReconciliationDateFromFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .ReconciliationDateFromFilterDatePicker.MaxValue))
                .ReconciliationDateFromFilterDatePicker.Value = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' Checks the 'To' date against its own MinValue and MaxValue in the same way as the 'From'
    ''' date check.
    ''' </summary>
    Public Sub ReconciliationDateToFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            ' Checks if 'To Date' is outside of the available date range.
            If .ReconciliationDateToFilterDatePicker.Value < .ReconciliationDateToFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .ReconciliationDateToFilterDatePicker.MinValue))
                .ReconciliationDateToFilterDatePicker.Value = Nothing
            End If

            ' Checks if 'To Date' is outside of the available date range.
            If .ReconciliationDateToFilterDatePicker.Value > .ReconciliationDateToFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .ReconciliationDateToFilterDatePicker.MaxValue))
                .ReconciliationDateToFilterDatePicker.Value = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' The grid counts as having no data when the cache is Nothing or GeneralHelpers.IsEmpty
    ''' reports its Data as empty.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields

            Dim gridHasNoData As Boolean
            gridHasNoData = (Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            Return New State(gridHasNoData)

        End With
    End Function

    ''' <summary>
    ''' Recalculates state and reapplies permissions. The GridTab permissions are reset first. The
    ''' export button is reset and hidden when there is no grid data, then applied. GridTab is
    ''' applied last so its permissions take precedence.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                _currentState = GetState()

                '- Main tab state permissions

                .GridTab.ControlPermissions.ResetState() 'Commence with enabling all

                '-Set additional state permissions here.

                .ExportReportButton.ControlPermissions.ResetState()
                ' Export is hidden whenever the grid has no data. For example, right after any
                ' filter change the cache is Nothing, so the export button is hidden.
                If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                '-Apply and override any other permissions that should prevail.
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch rex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, , rex.ParameterText, rex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

End Class

End Namespace
