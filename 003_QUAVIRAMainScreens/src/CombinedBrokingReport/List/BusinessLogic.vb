' Event handlers and state logic for a filtered list screen that shows a grid and exports a report
' to Excel. Each filter control's change handler re-checks the filters, empties the shared
' Grid_DATA cache, hides the content once the screen is initialised, and calls RefreshState. The
' Filter button then reloads through _cfg.Refresh, and RefreshGrids_GridTab rebinds the grid
' through _cfg.DataBinder whenever the cache is not valid. RefreshState derives a State from
' whether Grid_DATA holds rows and hides the Export button when it does not. Most handlers catch
' errors, flag the screen for abort-and-close, and report it in a Finally block.
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Reports

Namespace CombinedBrokingReport.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration set once in the constructor; every handler reaches controls, the
        ''' data binder, refresh and shutdown through it, so _currentState is the only state this
        ''' class keeps itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, and only RefreshState replaces it.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property : Private _currentState As State

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The report is built from the live filter control values. Export stays
                    ' consistent with the grid only because any filter change empties the cache
                    ' and RefreshState then hides the Export button.
                    Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New CombinedBroking.Excel.Report(
                        .ClientID, .ProductID, .LocationIDFilterComboBox.SelectedValue, .VintageFilterTextBox.Value, .FilterRegionIDFilterComboBox.SelectedValue))

                    ' A failed export is reported through the False return and ErrorMessage rather
                    ' than by throwing, so it bypasses both Catch blocks.
                    If Not reportHelper.OpenAsExcel() Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)

                Catch ciex As QUAVIRA.Common.Structures.CacheItemException
                    ' The CacheItemException clause must stay above the general Exception clause,
                    ' because VB picks the first matching Catch; this clause shows that
                    ' exception's own user message instead of the generic text.
                    MainForm.LogCustomMethodException(ciex, , "ExportReportButton_Click")
                    MessageBoxHelper.ShowOK(ciex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, , "ExportReportButton_Click")
                    ' Any other failure is logged under this handler's name and shown with the raw
                    ' exception message appended.
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. Keys not listed here fall through with no action, and
        ''' F11 and Alt+C also return at once so the main form can handle them.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    ' In "e.Alt And e.KeyCode = Keys.C" the comparison binds tighter than And, so
                    ' the test is e.Alt And (KeyCode = C) on two Booleans.
                    If e.KeyCode = Keys.F11 Then
                        'allow main form to handle
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'allow main form to handle
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A filter panel column width of 0 means the panel is collapsed, so F4
                        ' highlights the expand button; otherwise it highlights the collapse
                        ' button.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then 'filter button
                        ' Alt+F runs the filter only when the button has Edit permission. The
                        ' change handlers drop it to View while the filters are invalid, so the
                        ' shortcut cannot filter on invalid input.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Sender and e are passed as Nothing; FilterButton_Click never reads
                            ' them.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then 'clear filter button
                        ' Alt+L follows the same permission rule as Alt+F, but for the Clear
                        ' button.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch sdex As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its own error type, parameter text and user message
                ' to the shutdown; any other exception aborts with ErrorStatus.Abort.
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                ' Finally runs even after the Exit Sub in a Catch, so either failure path reaches
                ' ScreenCriticalError, named after this method through reflection.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' The grid is initialised lazily on first use. The reload is skipped only when the screen
        ''' is initialised, the grid is not dirty and Grid_DATA is valid; otherwise the grid is
        ''' rebound and its dependency permission is raised to Edit.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty _
            AndAlso Grid_DATA.IsValid Then Exit Sub
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        End Sub

        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                ' Emptying the cache first makes the Refresh below load fresh data instead of
                ' reusing rows from the previous filters.
                Grid_DATA.CacheItem = Nothing

                ' The flag is set before Refresh so the refresh sees that the user explicitly
                ' applied the filters.
                _cfg.IsFilterButtonClicked = True

                'REFRESH DATA
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Resets every filter to empty and reloads. Unlike the change handlers, it also clears the
        ''' flag and refreshes at once.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                'INVALIDATE DATA
                Grid_DATA.CacheItem = Nothing

                ' A fresh SpawnParameters drops any values the screen was opened with, so the
                ' refresh below cannot reapply them.
                _cfg.SpawnParameters = New SpawnParameters

                'CLEAR FILTER CONTROLS
                .ClientID = Nothing
                ' Client and product each keep two values, the ID used by the report and the
                ' display name in the selector, so both are cleared together.
                .ClientIDFilterSelector.Value = Nothing
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .VintageFilterTextBox.Value = Nothing
                .FilterRegionIDFilterComboBox.SelectedValue = Nothing

                'SET STATE
                _cfg.IsFilterButtonClicked = False

                ' Refresh runs only after all controls are cleared and the flag is reset, so it
                ' sees a fully empty filter.
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus to the first child of the content panel.
        ''' That panel must be a TableLayoutPanel with at least one control, or the cast or
        ''' Controls(0) throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel, then puts focus on the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the client selector as a modal dialog without a preset ClientID.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult =
                    CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration),
                                            New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

                ' On Cancel the current client filter is left exactly as it was.
                If result.Result = DialogResult.Cancel Then Exit Sub

                ' The ID goes to the field used by filtering and export; the client name goes to
                ' the visible selector text.
                .ClientID = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientName
            End With
        End Sub

        ''' <summary>
        ''' Same dialog flow as the client selector, but the product's full name is what the user
        ''' sees.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult =
                    CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration),
                                            New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {.ProductID = Nothing})

                If result.Result = DialogResult.Cancel Then Exit Sub

                .ProductID = CType(result.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(result.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
            End With
        End Sub

        ''' <summary>
        ''' Change handler for the client filter. It enables the Filter button only while
        ''' DataBinder.Filters_IsValid holds, empties the cache, and recomputes which buttons show.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If

                    'INVALIDATE DATA
                    Grid_DATA.CacheItem = Nothing

                    'CLEAR INITIALISED SCREEN STATE
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'REFRESH STATE
                    RefreshState()

                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the client handler, for the product selector text.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If

                    'INVALIDATE DATA
                    Grid_DATA.CacheItem = Nothing

                    'CLEAR INITIALISED SCREEN STATE
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'REFRESH STATE
                    RefreshState()

                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the client handler, for the location combo box selection.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If

                    'INVALIDATE DATA
                    Grid_DATA.CacheItem = Nothing

                    'CLEAR INITIALISED SCREEN STATE
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'REFRESH STATE
                    RefreshState()

                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps for the vintage box; it runs on each text change, while the range check is
        ''' left to VintageFilterTextBox_Leave.
        ''' </summary>
        Public Sub VintageFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If

                    'INVALIDATE DATA
                    Grid_DATA.CacheItem = Nothing

                    'CLEAR INITIALISED SCREEN STATE
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'REFRESH STATE
                    RefreshState()

                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the client handler, for the region combo box selection.
        ''' </summary>
        Public Sub FilterRegionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If

                    'INVALIDATE DATA
                    Grid_DATA.CacheItem = Nothing

                    'CLEAR INITIALISED SCREEN STATE
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'REFRESH STATE
                    RefreshState()

                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub

        ''' <summary>
        ''' Range check when focus leaves the vintage box: a value below MinValue or above MaxValue
        ''' shows a message and is cleared to Nothing.
        ''' </summary>
        Public Sub VintageFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso (.VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue) Then
                    ' The "#" format prints the bound as a whole number with no separators, so
                    ' 1900.6 appears as 1901, and a bound of 0 prints as an empty string.
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue))
                    .VintageFilterTextBox.Value = Nothing
                End If

                ' If the first check already cleared the value, the IsNot Nothing guard skips this
                ' one, so only one message appears.
                If .VintageFilterTextBox.Value IsNot Nothing AndAlso (.VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue) Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue))
                    .VintageFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' The flag given to State is True when there is no cache item or its Data is empty by
        ''' GeneralHelpers.IsEmpty; OrElse stops .Data from being read on a Nothing item.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Recomputes _currentState and reapplies permissions for the grid tab and Export button;
        ''' the filter change handlers call it after every change.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Both controls are reset before the state check, so Hide on Export is decided
                    ' afresh on each call and drops once data is loaded again.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        ' Hide is set only for the empty-data state; with data present Export
                        ' keeps whatever permission it had before the reset.
                        .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
                    End If
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    ' The grid tab gets no state permission here, so each call just reapplies it
                    ' from its reset state.
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch sdex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, parameterText:=sdex.ParameterText, userErrorMessage:=sdex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorStatus.Abort, exception:=ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg,,, Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Sub
    End Class
End Namespace
