' Handles user actions on a dialog for choosing a sales order line and its rotation number from a
' grid. Handlers write the choice into the shared Fields object and set the dialog result, which
' ends the dialog for the caller; reloading is left to the DataBinder. Handlers that can fail turn
' errors into the Configuration's abort flag and then report a critical screen error.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Main.DataStructures
Imports QUAVIRA.Main.Helpers
Imports CloudStreet.WinForms.Settings

Namespace SalesOrderLine_RotationNo.Selector
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Runs on both validation and Enter. It refreshes only when the search text or filters
    ''' changed. It first clears the pinned line ID so the reload becomes a plain search. Resetting
    ''' the previous text means a repeat press without edits does nothing.
    ''' </summary>
    Sub SearchTextBox_Validated(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
                    .SalesOrderLineID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    .SearchTextBox.ResetPrevText()
                End If
            End With

        Catch ex As ScreenDataException
            ' Data errors keep their own error type and message; any other exception is passed
            ' whole with no type.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Try
            With _cfg.Fields
                ' Only the select button acts: the line ID and rotation number are copied out of
                ' the row before the OK result ends the dialog.
                If buttonName = Fields.Grid_Columns.SelectButton.Name Then
                    .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                    .RotationNo = row.Value(Fields.Grid_Columns.RotationNo)
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Returns OK with both values cleared, so the caller can tell "no rotation number" apart from
    ''' a cancel.
    ''' </summary>
    Sub ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            .SalesOrderLineID = Nothing
            .RotationNo = Nothing
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

    Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.OK
    End Sub

    Sub CancelButton_Click(sender As Object, e As System.EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            ' The double-click acts as the select button when its permission is FullControl. It
            ' also acts when the permission is ReadWrite and the button is neither a data action
            ' nor modal, because AndAlso binds tighter than OrElse.
            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl _
                OrElse Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite _
                    AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction _
                    AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal Then

                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub

    Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                _cfg.Fields.MainClearButton.Highlight()
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            End If
        End With
    End Sub

End Class
End Namespace
