Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Main.DataStructures
Imports QUAVIRA.Main.Helpers
Imports CloudStreet.WinForms.Settings

Namespace SalesOrderLine.Selector
''' <summary>
''' Event handlers for the sales-order-line selector dialog. The chosen line is handed back through
''' Fields.SalesOrderLineID and SalesOrderLineNoText, together with the dialog result.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Subscribed to both Validated and EnterKeyPressed, so leaving the box and pressing Enter
    ''' share this path. The grid reloads only when the text or the filters changed. The earlier
    ''' selection is cleared first, and ResetPrevText afterwards means repeating the same text does
    ''' nothing.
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
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Nothing, ex)
        Finally
            ' Runs after either catch: a ScreenDataException passes its own error type, other
            ' exceptions pass Nothing. Any abort flagged above is then reported to the main form
            ' as a critical error before the handler returns.
            If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Try
            With _cfg.Fields
                ' Only the select button acts; other grid buttons leave the fields and the dialog
                ' result unchanged.
                If buttonName = Fields.Grid_Columns.SelectButton.Name Then
                    .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                    .SalesOrderLineNoText = row.Value(Fields.Grid_Columns.SalesOrderLineNoText)
                    ' The ID and its display text are both set before the OK result, so the caller
                    ' reads a matching pair.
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

    Sub ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            ' Clear returns OK with both values Nothing, so the caller can tell "no line chosen"
            ' apart from Cancel, which leaves the fields as they were.
            .SalesOrderLineID = Nothing
            .SalesOrderLineNoText = Nothing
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
            ' AndAlso binds tighter than OrElse, so FullControl alone allows a double-click
            ' select. ReadWrite additionally needs the select button to be neither a data action
            ' nor modal.
            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl _
                OrElse Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite _
                    AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction _
                    AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal Then

                ' This literal must equal SelectButton.Name, or Grid_ButtonClick ignores the call.
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub

    Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            ' F4 and F11 only highlight the Clear and Cancel buttons; any other key is ignored
            ' here.
            If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                _cfg.Fields.MainClearButton.Highlight()
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            End If
        End With
    End Sub

End Class
End Namespace
