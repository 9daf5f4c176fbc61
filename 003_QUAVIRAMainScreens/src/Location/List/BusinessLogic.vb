' Handles the user actions of the location list screen: adding or editing a location through the
' editor dialog, filter-panel keyboard shortcuts, applying and clearing filters, collapsing and
' expanding the filter panel, and reacting to filter edits. Every handler works through the shared
' Configuration held in _cfg, which owns the fields, the data binder and the Refresh cycle. Paths
' that apply or clear filters set Grid_DATA.CacheItem to Nothing before calling _cfg.Refresh, so
' the grid reloads. Editing a filter only hides the content panel and resets
' IsFilterButtonClicked, so results reappear only after an explicit filter action. The key and
' filter-change handlers catch errors into the abort state and report a critical screen error from
' Finally when it is set.
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main.Data
Imports CloudStreet.Reporting.Classes.Exports.ReportExtensions
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Main.Classes.Report
Imports ConfigurationEDIT = QUAVIRA.Main.Screens.Location.Editor.Configuration
Imports SpawnParametersEDIT = QUAVIRA.Main.Screens.Location.Editor.SpawnParameters

Namespace Location.List

Public Class BusinessLogic


    ''' <summary>
    ''' All screen state lives in this configuration; this class keeps none of its own.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Sub New(config As Configuration)

        _cfg = config

    End Sub


    ''' <summary>
    ''' Opens the editor with empty spawn parameters, so the dialog starts a new location rather
    ''' than loading one.
    ''' </summary>
    Public Sub ADDLOCATIONBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ConfigurationEDIT), New SpawnParametersEDIT)

            ' The list refreshes unless the user cancelled without row-version validation: Cancel
            ' with HasRowVersionValidation False gives True inside the brackets, which compares
            ' unequal to False, so there is no refresh; OK, or Cancel with validation, refreshes.
            If (result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation) = False Then
                _cfg.Refresh()
            End If

            ' After a cancel, focus goes back to the first filter control.
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With

    End Sub


    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) '2.1.1',2.1.2'

        Try


            With _cfg

                ' Select Case True runs only the first case whose condition holds; keys that match
                ' no case fall through with no effect.
                Select Case True

                    Case e.KeyCode = Keys.F11
                        Exit Sub

                    Case e.Alt And e.KeyCode = Keys.C
                        Exit Sub

                    Case e.KeyCode = Keys.F4

                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; otherwise it highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub


                    Case e.Alt And e.KeyCode = Keys.F

                        ' The shortcut acts only when the button itself has Normal permission, so
                        ' Alt+F cannot filter when a click would not be allowed.
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            ' Sender and event args are passed as Nothing because
                            ' FilterButton_Click does not read them.
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    Case e.Alt And e.KeyCode = Keys.L

                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub


                End Select


            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(, , ex)

        Finally

            ' Runs whether or not an exception occurred, so an abort set by either catch is always
            ' reported.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only on the first load, when the grid is
    ''' dirty, or when the cached Grid_DATA is no longer valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

        If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()

        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then

            _cfg.DataBinder.Refresh_Grid()

            ' Once data is bound, the grid's dependency permission is set to Normal.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Normal

        End If


    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)


        With _cfg.Fields

            Select Case buttonName

                ' A row without a LocationID opens nothing.
                Case "GRID_EDITLOCATIONBUTTON"

                    If row.Value(Fields.Grid_Columns.LocationID) Is Nothing Then
                        Exit Sub
                    End If

                    ' Passes the row's LocationID so the editor loads that location; unlike
                    ' adding, a cancel here does not move focus to the filters.
                    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ConfigurationEDIT), New SpawnParametersEDIT With {
                         .LocationID = row.Value(Fields.Grid_Columns.LocationID)
                     })

                    If (result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation) = False Then
                        _cfg.Refresh()
                    End If

            End Select



        End With

    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

        With _cfg.Fields

            ' AndAlso binds tighter than OrElse, so a double-click edits when the button is
            ' Normal, or when it is ReadOnly, not a data action and not modal.
            If (Fields.Grid_Columns.EditLocationButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal OrElse
                Fields.Grid_Columns.EditLocationButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Fields.Grid_Columns.EditLocationButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditLocationButton.ControlPermissions.IsModal = False) Then
                Grid_ButtonClick(sender, "GRID_EDITLOCATIONBUTTON", row)
            End If


        End With

    End Sub

    ''' <summary>
    ''' Also fires on Enter in the search text box and the location type combo box.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)


        With _cfg.Fields

            'Forces Refresh.
            Grid_DATA.CacheItem = Nothing

            '2.6.3'
            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With


    End Sub

    ''' <summary>
    ''' Resets spawn parameters and both filter controls, then refreshes with IsFilterButtonClicked
    ''' False, so the content panel stays hidden until the user filters again.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            'Forces Refresh.
            Grid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New SpawnParameters
            .DBSearchTextFilterTextBox.Value = Nothing
            .LocationTypeIDFilterComboBox.SelectedValue = Nothing

            '2.6.3'
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' After collapsing, focus moves forward from the first control in the content panel, which
    ''' requires that panel to hold at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()

    End Sub

    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' The Filter button is enabled only while the current filter values are valid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Forces Refresh.
                Grid_DATA.CacheItem = Nothing

                '2.6.3'
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(, , ex)

        Finally

            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


    ''' <summary>
    ''' Same rules as the search text box handler, applied to the location type selection.
    ''' </summary>
    Public Sub LocationTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Forces Refresh.
                Grid_DATA.CacheItem = Nothing

                '2.6.3'
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(, , ex)

        Finally

            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


End Class
End Namespace
