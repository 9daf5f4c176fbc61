' Handles the events of a client list screen, always through the Configuration given to the
' constructor: its Fields hold the filter controls, grid and buttons, and its DataBinder checks
' the filters and fills the grid. Changing a filter discards the cached grid data in Grid_DATA,
' hides the content panel and shows or hides the Filter button by whether the filters are valid.
' The Filter button, or Alt+F, then marks the filter as applied and refreshes the screen.
' RefreshState builds a State from whether Grid_DATA has a non-empty cache item and hides the
' export button when it has none. Grid buttons and row double clicks open detail, sales order or
' sales analysis screens for the row's ClientID, and errors in the key and filter handlers close
' the screen through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers


Namespace Client.List

    Public Class BusinessLogic

#Region " Class fields "

        ''' <summary>
        ''' Screen configuration that every handler reads and writes; the constructor sets it and it
        ''' is never replaced.
        ''' </summary>
        Private ReadOnly cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this, so it stays Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Stores the configuration only; no controls are touched until an event arrives.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            cfg = config
        End Sub

#End Region

#Region " Action Selected  methods "

        ' GEN START

        Public Sub ADDCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With cfg.Fields
                ' Passes empty spawn parameters, with no ClientID, so the details screen opens for
                ' a new client rather than an existing one.
                App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters(), False)
            End With
        End Sub

        ' GEN END

        ' GEN START

        Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With cfg.Fields
                Try
                    ' The report gets the current filter control values directly, in this order.
                    ' It does not use what the grid last loaded, so it reflects filters that have
                    ' been changed but not yet applied.
                    Dim report As New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.Client.Excel.Report(.DBSearchTextFilterTextBox.Value, .ClientTypeIDFilterComboBox.SelectedValue, .AccountManagerUIDFilterComboBox.SelectedValue, .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue, .IsWWAgencyFilterCheckBox.IsChecked.Value, .IsNotWWAgencyFilterCheckBox.IsChecked.Value, .IsWooCommerceFilterCheckBox.IsChecked.Value, .IsNotWooCommerceFilterCheckBox.IsChecked.Value, .IsActiveFilterCheckBox.IsChecked.Value, .IsNotAnonymousFilter))
                    ' OpenAsExcel signals failure by returning False rather than throwing, so its
                    ' ErrorMessage is shown here.
                    If Not (report.OpenAsExcel()) Then
                        MessageBoxHelper.ShowOK(report.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    ' Cache errors carry their own user-facing text. Unlike the other handlers,
                    ' this one only logs and reports the error and leaves the screen open.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    ' Any other failure shows the raw exception message after a fixed prefix.
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub

        ' GEN END

#End Region

#Region " Key down methods "

        ' GEN START
        
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With cfg
                    ' F11 and Alt+C leave at once, so none of the shortcut branches below run for
                    ' them.
                    If (e.KeyCode = Keys.F11) Then
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    If (e.KeyCode = Keys.F4) Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' points at the expand button. Otherwise it points at the collapse button.
                        ' The button is only highlighted, not clicked.
                        If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                            cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub
                    End If

                    If (e.Alt And e.KeyCode = Keys.F) Then
                        ' The shortcut runs the filter only when the Filter button is currently
                        ' enabled, so it cannot bypass the Hidden state that the filter handlers
                        ' set for invalid filters.
                        If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' The handler ignores sender and e, so passing Nothing for both is
                            ' enough.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If


                    If (e.Alt And e.KeyCode = Keys.L) Then
                        ' Alt+L clears the filters under the same enabled check as Alt+F.
                        If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If




                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type, parameters and user message. Any
                ' other exception is recorded as a SystemError.
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                ' The Finally block checks the flag whether or not this call set it, so an abort
                ' flagged earlier also ends the screen here.
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        ' GEN END

#End Region

#Region " Refresh Grids methods "

        ' GEN START
        
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The grid is initialised on demand the first time its tab is refreshed.
            If Not cfg.Fields.Grid.IsInitialised Then
                cfg.Fields.Grid.Initialise()
            End If
            ' Reloads unless all three hold: the screen is initialised, the grid is not dirty and
            ' Grid_DATA is valid. For example, with the screen initialised, a clean grid and valid
            ' data, nothing reloads, but after a filter change drops the cache item, a failing
            ' IsValid forces Refresh_Grid.
            If Not (cfg.IsInitialised AndAlso (Not cfg.Fields.Grid.IsDirty)) OrElse Not Grid_DATA.IsValid() Then
                cfg.DataBinder.Refresh_Grid()
                ' The grid's dependency permission is enabled only after a reload, so a skipped
                ' reload leaves it unchanged.
                cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub
        
        ' GEN END

#End Region

#Region " Grid Button Click method "

        ' GEN START
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Each case opens its screen only when the row's ClientID is not Nothing; a button
            ' name matching no case does nothing.
            With cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITCLIENTBUTTON"
                        If (Not row(Fields.Grid_Columns.ClientID) Is Nothing) Then
                            App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID)}, False)
                        End If
                    Case "GRID_VIEWSALESORDERBUTTON"
                        If (Not row(Fields.Grid_Columns.ClientID) Is Nothing) Then
                            ' The sales order list covers the year up to RENNONOR.SysDate. If SysDate
                            ' is Nothing, both dates are Nothing, because of the null-conditional
                            ' AddYears.
                            App.MainForm.OpenScreen(GetType(SalesOrder.List.Configuration), New SalesOrder.List.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID), .OrderFromDate = RENNONOR.SysDate?.AddYears(-1), .OrderToDate = RENNONOR.SysDate}, False)
                        End If
                    Case "GRID_VIEWSALESORDERLINE_SALESANALYSISBUTTON"
                        If (Not row(Fields.Grid_Columns.ClientID) Is Nothing) Then
                            ' Uses the same one-year window ending at RENNONOR.SysDate as the
                            ' sales order case, passed as DateFrom and DateTo.
                            App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrderLine_SalesAnalysis.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrderLine_SalesAnalysis.Details.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID), .DateFrom = RENNONOR.SysDate?.AddYears(-1), .DateTo = RENNONOR.SysDate}, False)
                        End If
                End Select
            End With
        End Sub
        ' GEN END

#End Region

#Region " RowDoubleClick method "

        ' GEN START
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With cfg.Fields
                ' A double click acts as the edit button when that button is enabled, or when it
                ' is Modal but is neither a data action nor modal in its own permissions. For
                ' example, Modal with IsDataAction False and IsModal False opens the client, while
                ' Modal with IsModal True does nothing.
                If (Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal AndAlso Not (Fields.Grid_Columns.EditClientButton.IsDataAction OrElse Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal))) Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
                End If
            End With
        End Sub
        ' GEN END

#End Region

#Region " Filter updated methods "

        ' GEN START
        
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With cfg.Fields
                ' The cache item is cleared before Refresh, so GetState reports no grid data until
                ' the refresh fills it again.
                Grid_DATA.CacheItem = Nothing
                ' Set before Refresh so the refresh runs with the filter marked as applied. The
                ' filter change handlers reset this flag to False.
                cfg.IsFilterButtonClicked = True
                cfg.Refresh()
            End With
        End Sub
        
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' New spawn parameters drop any values the screen was opened with, so they cannot
                ' come back on the next refresh.
                cfg.SpawnParameters = New SpawnParameters()
                .DBSearchTextFilterTextBox.Value = Nothing
                .ClientTypeIDFilterComboBox.SelectedValue = Nothing
                .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
                .IsWWAgencyFilterCheckBox.IsChecked = False
                ' These are the default filters: not a QUAVIRA agency, active, and not anonymous.
                ' Any change here changes what an empty filter shows.
                .IsNotWWAgencyFilterCheckBox.IsChecked = True
                .IsWooCommerceFilterCheckBox.IsChecked = False
                .IsNotWooCommerceFilterCheckBox.IsChecked = False
                .IsActiveFilterCheckBox.IsChecked = True
                .IsNotAnonymousFilter = True
                ' The flag is reset before Refresh, so clearing refreshes as an unapplied filter,
                ' unlike FilterButton_Click.
                cfg.IsFilterButtonClicked = False
                cfg.Refresh()
            End With
        End Sub
        
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Collapses the filter panel, then moves focus forward from the first control in the
            ' content panel so that focus does not stay in the hidden filters.
            App.MainForm.CollapseFilterPanel(cfg.IsContentShowing)
            cfg.SelectNextControl(CType(cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub
        
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Expands the filter panel and puts focus on its first filter.
            App.MainForm.ExpandFilterPanel(cfg.IsContentShowing)
            cfg.SelectFirstFilter()
        End Sub
        
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With cfg.Fields
                    ' This and the other filter change handlers follow the same steps. The Filter
                    ' button is shown only while the filters pass DataBinder validation, and the
                    ' cached grid data is dropped.
                    Dim hasValidFilters As Boolean = cfg.DataBinder.Filters_IsValid()
                    If hasValidFilters Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' Once the screen is initialised, a change also marks the filter as unapplied
                    ' and hides the content panel, so the old results are not shown against the
                    ' new filter values. During initialisation both are left alone.
                    If cfg.IsInitialised Then
                        cfg.IsFilterButtonClicked = False
                        cfg.SetContentPanelVisibility(False)
                    End If
                    ' The cache item is now Nothing, so GetState reports no grid data and
                    ' RefreshState hides the export button until the filter is applied again.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With cfg.Fields
                    ' Same steps as the search text handler: the Filter button follows filter
                    ' validity, the cached data is dropped, and once initialised the content panel
                    ' is hidden.
                    Dim hasValidFilters As Boolean = cfg.DataBinder.Filters_IsValid()
                    If hasValidFilters Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If cfg.IsInitialised Then
                        cfg.IsFilterButtonClicked = False
                        cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With cfg.Fields
                    ' Same steps as the search text handler, run for a change of account manager.
                    Dim hasValidFilters As Boolean = cfg.DataBinder.Filters_IsValid()
                    If hasValidFilters Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If cfg.IsInitialised Then
                        cfg.IsFilterButtonClicked = False
                        cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        ' GEN END
        
        ' GEN START
        
        Public Sub FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With cfg.Fields
                    ' Same steps as the search text handler, run for a change of direct debit
                    ' schedule type.
                    Dim hasValidFilters As Boolean = cfg.DataBinder.Filters_IsValid()
                    If hasValidFilters Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If cfg.IsInitialised Then
                        cfg.IsFilterButtonClicked = False
                        cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With cfg.Fields
                    ' Same steps as the search text handler, run when the active checkbox toggles.
                    Dim hasValidFilters As Boolean = cfg.DataBinder.Filters_IsValid()
                    If hasValidFilters Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If cfg.IsInitialised Then
                        cfg.IsFilterButtonClicked = False
                        cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        ' GEN END

#End Region

#Region " State methods "

        ' GEN START
        Protected Function GetState() As State
            With cfg.Fields
                ' The State holds a single flag that is true when there is no cache item or its
                ' data is empty; RefreshState reads it back as HasNoGridData.
                Return New State((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))
            End With
        End Function

        Public Sub RefreshState()
            Try
                With cfg.Fields
                    ' Stored so that CurrentState gives other code the state that the permissions
                    ' below were last applied from.
                    _currentState = GetState()
                    
                    ' Both controls are reset before any rule is set, so their state permissions
                    ' are rebuilt from the current state on each call rather than kept from an
                    ' earlier call.
                    .GridTab.ControlPermissions.ResetState()
                    
                    .ExportReportButton.ControlPermissions.ResetState()
                    
                    ' Exporting is hidden when there is no grid data. The tab has no state rule,
                    ' so it is only reset and re-applied.
                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                    ' Nothing takes effect on a control until its ApplyPermissionType runs after
                    ' the state permission is set.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                    
                End With
            Catch ex As ScreenDataException
                cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                cfg.SetAbortAndClose(ErrorType.SystemError, Nothing, ex)
            Finally
                If cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(cfg)
                End If
            End Try
        End Sub
        
        ' GEN END

#End Region

    End Class

End Namespace
