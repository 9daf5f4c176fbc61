' Handles the client selector's user events. A changed search or filter reruns the grid query, and
' the select button or a permitted double-click copies the row's client into the shared fields and
' closes the dialog with OK. Clear returns OK with no client, and Cancel returns Cancel. The
' caller reads the chosen client from the fields afterwards, and handlers that can fail report
' errors through the configuration's abort flag.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security

Namespace Client.Selector
Public Class BusinessLogic
    ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "Field Events"

    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The grid is requeried only when the text or a filter has changed. ClientID is
                ' dropped first so the search is not pinned to an earlier pick, and ResetPrevText
                ' runs after the refresh so the next check compares against this text.
                If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
                    .ClientID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    .SearchTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.GeneralError,,ex)
        Finally
            ' This runs whether or not the handler failed, so an abort already flagged on the
            ' configuration also reaches the critical-error screen here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Try
            With _cfg.Fields
                If buttonName = "GRID_SELECTBUTTON" Then
                    .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                    .ClientName = row.Value(Fields.Grid_Columns.ClientName)
                    ' Setting DialogResult on a modally shown form closes it, so both fields must
                    ' be filled before this line.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.GeneralError,,ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ClearButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            .ClientID = Nothing
            .ClientName = Nothing
            ' OK is returned with both values cleared, so the caller can tell an explicit "no
            ' client" apart from Cancel.
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            ' A double-click acts as the select button when that column is writable, or read-only
            ' but neither a data action nor modal.
            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse _
                       (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso _
                        Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso _
                        Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            ' Only F4 and F11 are handled; other keys do nothing here.
            Select Case e.KeyCode
                Case Keys.F4  'Clear Button
                    _cfg.Fields.MainClearButton.Highlight()
                Case Keys.F11 'Cancel
                    _cfg.Fields.MainCancelButton.Highlight()
            End Select
        End With
    End Sub
End Class
End Namespace
