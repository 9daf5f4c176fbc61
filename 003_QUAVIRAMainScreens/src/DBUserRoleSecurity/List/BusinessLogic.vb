' Handles the user actions of the role-permission list screen: filter combo changes, the filter
' and clear buttons, collapsing and expanding the filter panel, keyboard shortcuts, the grid's
' edit button and row double-click, and the Excel export. It reaches the fields, data binder and
' screen flags only through the Configuration that created it. Most actions discard the shared
' grid cache (Grid_DATA.CacheItem) and then call Configuration.Refresh. Refresh reloads the grid
' through RefreshGrids_GridTab and recomputes button state through RefreshState. State records
' only whether the grid has data, and RefreshState uses it to disable the export button when there
' is none.
Option Explicit On
Option Strict On
Option Infer On

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Bars
Imports CloudStreet.WinForms.Layout.Popups
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security.Permissions
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Bars
Imports CloudStreet.WinForms.Controls.Evaluations
Imports CloudStreet.WinForms.Controls.Menus
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Trees
Imports CloudStreet.WinForms.Controls.Tabs
Imports CloudStreet.WinForms.Controls.Images
Imports CloudStreet.WinForms.Constants.Toolbar
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Main.Screens.DBUserRoleSecurity.Editor

Namespace DBUserRoleSecurity.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Owning screen configuration. Configuration.Initialise creates Fields before this object
        ''' and passes itself, so Fields exists by the time any handler runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot built by RefreshState. Until the first call it is the default structure,
        ''' so CurrentState reports HasNoGridData as False.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the Excel role-permission report from the current selected values of both filter
        ''' combos, which are Nothing after Clear, and opens it. A False result from OpenAsExcel
        ''' shows the helper's own error message.
        ''' </summary>
        Public Sub ExportReportButton_Click _
            (ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields
                Try
                    Dim reportHelper = New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.RolePermission.Excel.Report(.UserRoleIDFilterComboBox.SelectedValue, .SecurityGroupIDFilterComboBox.SelectedValue))
                    If reportHelper.OpenAsExcel(Nothing, Nothing) = False Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As QUAVIRA.Common.Structures.CacheItemException
                    ' A cache failure is logged and its user-facing message is shown. The generic
                    ' branch below instead prefixes the raw exception text.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "ExportReportButton_Click")
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Return
                Catch ex As System.Exception
                    ' Any other exception is logged and its message is shown to the user.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "ExportReportButton_Click")
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
                    Return
                End Try
            End With

        End Sub

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    ' F11 and Alt+C are ignored and return without any action.
                    If (e.KeyCode = Keys.F11) Then Return
                    If (e.Alt And e.KeyCode = Keys.C) Then Return

                    'Toggle the Filter Panel...
                    If e.KeyCode = Keys.F4 Then
                        'The filter panel is collapsed, so expand it...
                        If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            'The filter panel is expanded, so collapse it...
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        ' Returning here keeps F4 from falling through to the Alt shortcuts below.
                        Return
                    End If

                    'Open a new Filter...
                    If (e.Alt And e.KeyCode = Keys.F) Then
                        ' Alt+F acts only while the filter button is enabled, which the combo
                        ' handlers decide from Filters_IsValid. Focus moves to the button first,
                        ' then the same handler a mouse click uses runs with Nothing arguments.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return

                        'Clear the current Filter...
                    ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                        ' Alt+L follows the same enabled check and focus-then-click pattern, using
                        ' the clear handler.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return

                    End If

                    Rem Fields for COMBOBOXFILTERs "UserRoleIDFilterComboBox" and "SecurityGroupIDFilterComboBox" 
                    Rem Fields for FILTERPANELBUTTONs "FilterPanelCollapseButton" and "FilterPanelExpandButton" and "FilterPanelFilterButton" and "FilterPanelClearButton" 

                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' Screen data exceptions carry their own error type, parameter text and user
                ' message into the abort flag.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                ' Any other exception is passed as the exception object with a fixed code.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' The flag is checked, not whether this call threw, so an abort flag already set
                ' on the configuration also triggers the critical error report.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "KeyDown")
            End Try

        End Sub

        ''' <summary>
        ''' Configuration.Refresh calls this only when the grid tab is selected and content is
        ''' showing. The grid is initialised lazily on first use.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

            If _cfg.Fields.Grid.IsInitialised = False Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The reload is skipped only when the screen is initialised, the grid is not dirty and
            ' the cached data is valid. During the first Refresh from ShowScreen, IsInitialised is
            ' still False, so the grid always loads then.
            If (_cfg.IsInitialised AndAlso _cfg.Fields.Grid.IsDirty = False) AndAlso _
                Grid_DATA.IsValid Then
                Exit Sub
            End If
            _cfg.DataBinder.Refresh_Grid()
            ' After a load the grid's dependency permission is set to Enabled.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub

        Public Sub Grid_ButtonClick _
            (ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields

                ' Only the edit button is handled; any other button name does nothing.
                Select Case buttonName
                    Case Fields.Grid_Columns.EditDBUserRoleSecurityButton.Name

                        ' Exit Sub if there's no Primary Key available
                        If row.Value(Fields.Grid_Columns.UserRoleSecurityID) Is Nothing Then Exit Sub

                        ' The row's UserRoleSecurityID is passed as a nullable integer to the
                        ' editor dialog's spawn parameters.
                        Dim result = App.MainForm.OpenDialog _
                            (GetType(Editor.Configuration), _
                             New Editor.SpawnParameters() With {.UserRoleSecurityID = DirectCast(row.Value(Fields.Grid_Columns.UserRoleSecurityID), Integer?)})
                        ' The list refreshes after any result except Cancel. A cancelled dialog
                        ' still triggers a refresh when it reports row-version validation.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Double-click reuses the edit button path. It needs the button enabled, or disabled while
        ''' neither a data action nor modal-restricted, and the row's IsCompositeUserConfigurable
        ''' true. Example: disabled, not a data action, not modal, composite True opens the editor.
        ''' A Nothing composite value converts to False and blocks it.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields

                If (Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse _
                    (Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled AndAlso _
                     Not Fields.Grid_Columns.EditDBUserRoleSecurityButton.IsDataAction AndAlso _
                     Not Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.IsModal)) _
                    AndAlso CBool(row.Value(Fields.Grid_Columns.IsCompositeUserConfigurable)) Then
                    Grid_ButtonClick(sender, Fields.Grid_Columns.EditDBUserRoleSecurityButton.Name, row)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Clearing the cache makes RefreshGrids_GridTab reload. The flag makes Refresh set
        ''' IsContentShowing when the filters are valid.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Empty spawn parameters and cleared combos reset the filters. The flag set to False keeps
        ''' Refresh from showing content until the filter button is used again.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters()
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .SecurityGroupIDFilterComboBox.SelectedValue = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus moves to the next tab stop after the first control of the content panel,
            ' wrapping if needed.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Enables the filter button only when the data binder reports a valid filter combination.
        ''' Otherwise it disables the button and hides the restriction.
        ''' </summary>
        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.DisabledHideRestriction
                    End If

                    ' Dropping the cache here also makes the RefreshState call below report no
                    ' grid data, which disables export until the filter is applied.
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation completes, content visibility is left to Refresh.
                    ' Afterwards any filter change hides the content until the filter button is
                    ' clicked.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "UserRoleIDFilterComboBox_SelectedValueChanged")
            End Try

        End Sub

        ''' <summary>
        ''' Same rules as the user role combo handler: filter button state from Filters_IsValid,
        ''' cache dropped, content hidden after initialisation, then state refreshed.
        ''' </summary>
        Public Sub SecurityGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.DisabledHideRestriction
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "SecurityGroupIDFilterComboBox_SelectedValueChanged")
            End Try

        End Sub

        ''' <summary>
        ''' HasNoGridData is True when there is no cache item, or when its Data is empty according
        ''' to GeneralHelpers.IsEmpty.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Both permissions are reset before the state rule is applied, so a restriction from an
        ''' earlier call is lifted once data exists. The grid tab gets no state rule and only has
        ''' its permissions reset and reapplied. Configuration.Refresh calls this after every
        ''' refresh.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.DisabledHideRestriction
                    End If

                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "RefreshState")
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Immutable snapshot of the screen state, set only through the constructor.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property HasNoGridData As Boolean

        Public Sub New(ByVal HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub

    End Structure

End Namespace
