Imports QUAVIRA.Common.Structures

Namespace About.Editor

''' <summary>
''' The About dialog only closes.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Keeps the Configuration that owns this screen; the fields, the dialog form and the abort
    ''' state are all reached through it.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Gets the keys that Configuration.KeyDown passes on. F11 only highlights the Close button and
    ''' leaves at once, before the Alt check. Alt+C closes the dialog the same way a click does.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            'F11 = Close
            If e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
                Exit Sub
            End If

            'ALT+C
            If e.Alt And e.KeyCode = Keys.C Then
                CancelButton_Click(Nothing, Nothing)
            End If

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' Runs after either catch, so an error recorded by SetAbortAndClose reaches
            ' MainForm.ScreenCriticalError before the key handling ends.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing, yet Configuration.Refresh calls it on every refresh.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    End Sub

    ''' <summary>
    ''' Controller adds this as the Close button's Click handler, and Alt+C calls it directly. It
    ''' reads neither sender nor e, so Nothing is passed for both.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

End Class

End Namespace
