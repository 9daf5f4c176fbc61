Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.Structures

Namespace Login_TwoFactorValidate.Editor

''' <summary>
''' The access code entry: OK closes the dialog once a code is entered; MainForm then verifies it.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Keeps the configuration through which every handler reaches the fields, the dialog form and
    ''' the abort state.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

#Region "System Generated Event Handlers"

    ''' <summary>
    ''' Reached through the configuration's KeyDown. Keys are tested in order and the method returns
    ''' on the first match, so F7, F8, F12, Alt+S, F11 and Alt+C each do one thing per press.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                'F7 = Select Back Control
                'F8 = Select Forward Control
                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Windows.Forms.Control), False)
                    Exit Sub
                End If
                If e.KeyCode = Keys.F8 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Windows.Forms.Control), True)
                    Exit Sub
                End If

                'F12 = Save
                If e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only highlight their button; neither closes the dialog.
                    .Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If

                'ALT+S + Condition
                If e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S checks that OK is enabled before focusing and clicking it, so with no
                    ' code entered these keys do nothing. MainSaveButton_Click checks again.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                'F11 = Cancel
                If e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If

                'ALT+C + Condition
                If e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C is not checked, because Main_RefreshControlPermissions keeps Close
                    ' enabled on every call.
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    Exit Sub
                End If

            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException passes its error type, parameter text and user message on,
            ' while any other exception becomes a SystemError holding the exception.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' Reports through MainForm.ScreenCriticalError whenever the abort flag is set, whether
            ' or not a catch ran.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Fires on each text change. While WFSV.IsSuppressEvents is set it does nothing; otherwise it
    ''' marks the screen dirty and recomputes OK.
    ''' </summary>
    Public Sub AccessCodeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If WFSV.IsSuppressEvents Then Exit Sub
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChange)

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' OK is enabled once every box is filled; Cancel always.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        ' Re-evaluated from the current box value on every call, so the result is the same
        ' whatever triggered it.
        With _cfg.Fields
            If Main_IsValid() Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            .MainCancelButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            ' A non-null Value is the only rule; nothing here checks the code's length or
            ' characters.
            If .AccessCodeTextBox.Value Is Nothing Then Return False
        End With

        Return True

    End Function

    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The guard keeps a call made while OK is disabled, such as one that does not come from
        ' the button itself, from setting the OK result.
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub

        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Cancel needs no check, since Close is always enabled.
        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

End Class

End Namespace
