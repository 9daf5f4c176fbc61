' Handles the keyboard input and the Cancel action of the error log dialog, and routes any failure
' into the configuration's abort-and-close path.
Namespace ErrorLog.Editor
''' <summary>
''' Runs the keyboard shortcuts and Close of the read-only error log dialog.
''' </summary>
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' F11 only highlights the Cancel button; Alt+C presses it, but only while its current permission
  ''' is Enabled.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      ' Any other exception is passed on whole with code 19; in either case the Finally block
      ' reports the abort to the main form.
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub


End Class
End Namespace
