' Handles the screen's UI events. The two button handlers hand their work to CustomMethods and
' show any user message from the returned result. The grid handlers open the event-log editor for
' a row, and RefreshGrids decides whether DataBinder must reload the event-log grid. Configuration
' owns the single instance and Controller attaches these methods to control events, so every
' method reaches shared state such as Fields, CustomMethodResult and IsInitialised through _cfg.
' Exceptions from button work are logged and swallowed, while failures in KeyDown mark the screen
' for abort and close.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Base
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Enums
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceExport.Details
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration, through which every handler reaches the fields, data binder
        ''' and custom methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ' CUSTOM METHODS
        '-----------------------------------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------------------------

        Public Sub ExportToWebButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' The result is stored on the configuration so it stays readable after the
                    ' handler returns; a dialog appears here only when the result reports
                    ' HasMessage.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExportToWebButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                Catch ex As Exception
                    ' Any exception, whether from the custom method or the message box, is logged
                    ' with this file and method name and then swallowed, so a failed button press
                    ' leaves the screen open.
                    MainForm.LogCustomMethodException(ex, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\WooCommerceExport\WooCommerceExport.Details\BusinessLogic.vb", _
                        "ExportToWebButton_Click")
                End Try
            End With
        End Sub

        Public Sub SyncPreviewButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SyncPreviewButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\WooCommerceExport\WooCommerceExport.Details\BusinessLogic.vb", _
                        "SyncPreviewButton_Click")
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Configuration.KeyDown forwards every key press on the screen to this method. The two
        ''' catch blocks are kept apart so that screen-data failures keep their own details when the
        ''' screen aborts.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndCloseScreenDataException(ex)
            Catch ex As Exception
                ' Any other exception is recorded as an unknown error. In both cases the Finally
                ' block sees IsAbortAndClose and hands the screen to ScreenCriticalError.
                _cfg.SetAbortAndClose(ErrorTypes.UnknownError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_EventLog_WooCommerceTab(ByVal sender As Object, ByVal e As EventArgs)
            ' The grid is initialised lazily on the first refresh, so this check must come before
            ' any data is bound.
            If Not _cfg.Fields.EventLog_WooCommerceGrid.IsInitialised Then _cfg.Fields.EventLog_WooCommerceGrid.Initialise()

            ' Reload is skipped only when all three conditions hold. During the first ShowScreen,
            ' IsInitialised is still False, so the grid always loads once. DataBinder sets the
            ' grid's IsDirty after merging error rows, so the next refresh reloads again.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.EventLog_WooCommerceGrid.IsDirty AndAlso EventLog_WooCommerceGrid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_EventLog_WooCommerceGrid()
            ' Set after the reload, so the grid's dependency permission is Editable whenever fresh
            ' data has been bound.
            _cfg.Fields.EventLog_WooCommerceGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
        End Sub

        ''' <summary>
        ''' Only the edit-button column is handled, and clicks from any other button column fall
        ''' through the Select Case. After the editor closes, the whole screen refreshes unless the
        ''' dialog was cancelled without a row-version validation.
        ''' </summary>
        Public Sub EventLog_WooCommerceGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ColumnName
                        ' Check if the grid row has a value for EventLogID
                        If row.Value(Fields.EventLog_WooCommerceGrid_Columns.EventLogID) Is Nothing Then Exit Sub

                        ' Open the "Edit Event Log" screen in modal in DATA MODE
                        Dim sr As ScreenResult
                        Dim spawnParameters As New EventLog.Editor.SpawnParameters()
                        ' The Nothing check above ensures CInt receives a value; a value that
                        ' cannot convert to Integer would still throw from CInt.
                        spawnParameters.EventLogID = CInt(row.Value(Fields.EventLog_WooCommerceGrid_Columns.EventLogID))
                        sr = App.MainForm.OpenDialog(GetType(EventLog.Editor.Configuration), spawnParameters)

                        ' If the modal screen was not cancelled, or the row version was checked, then refresh the data in this screen
                        If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then _cfg.Refresh()
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Makes a double-click act as a click on the edit button, but only when that button could
        ''' be clicked. That means permission Editable, or DataEditableOnly for a button that is
        ''' neither a data action nor modal; any other permission makes the double-click do nothing.
        ''' </summary>
        Friend Sub EventLog_WooCommerceGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            ' The literal button name is passed to ButtonClick, whose Select Case opens the editor
            ' only when the literal equals EditEventLogButton.ColumnName.
            With _cfg.Fields
                ' Check if the user has rights to the edit event log button
                If Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse _
                       (Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.DataEditableOnly _
                         AndAlso Not Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.IsDataAction AndAlso Not Fields.EventLog_WooCommerceGrid_Columns.EditEventLogButton.ControlPermissions.IsModal) Then
                    'Then simulate click on EditEventLogButton
                    EventLog_WooCommerceGrid_ButtonClick(sender, _
                        "EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON", row)
                End If
            End With
        End Sub
    End Class
End Namespace
