Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace DBUserRoleSecurity.Editor

    ''' <summary>
    ''' Handlers of the role permission dialog: a new permission makes it dirty; Save stores it and closes.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set only by RefreshState and holds Nothing until RefreshState runs.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backwards and forwards through the content panel's tab stops. F12
        ''' and F11 only highlight Save and Cancel. Alt+S saves only when Save is Enabled, while
        ''' Alt+C cancels with no such check.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' The click handler is called directly, and it checks Save's
                            ' permission again itself.
                            MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
                        .Fields.MainCancelButton.Select()
                        CancelButton_Click(Nothing, Nothing)
                    End If
                End With
            Catch sde As ScreenDataException
                ' A ScreenDataException keeps its own error details; any other exception is
                ' recorded under the fixed code 19. Finally reports a critical error whenever an
                ' abort flag is set.
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub PermissionTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' Changes made while events are suppressed do not mark the dialog dirty.
                If CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents Then Return
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
            Catch sde As ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Save is usable once the permission has changed and one is chosen; Cancel always.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Both conditions are needed, so a dirty dialog with no permission type selected
                ' still leaves Save Disabled.
                If isDirty AndAlso Main_IsValid() Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' The caption becomes "&Cancel" only while changes are pending; otherwise the
                ' button's default caption is restored.
                If isDirty Then
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                ' Cancel stays enabled in every case, so the dialog can always be closed.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Checks only that some permission type is selected and does not check which one.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Return _cfg.Fields.PermissionTypeIDComboBox.SelectedValue IsNot Nothing
        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                ' Both flags come from UserRoleSecurityID alone and are always opposites: the
                ' first is True when there is no ID, the second when there is one.
                Return New State(Not .UserRoleSecurityID.HasValue, .UserRoleSecurityID.HasValue)
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Save's state is reset before its permissions are reapplied, so it reflects
                    ' the newly computed State.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch sde As ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Clicks and Alt+S do nothing unless Save is currently Enabled.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return
                ' If Main_PreSave or Main_Save returns False, the dialog stays open with its
                ' values in place.
                If Not _cfg.DataBinder.Main_PreSave() Then Return
                If _cfg.DataBinder.Main_Save() Then
                    ' After a successful save, the dialog either closes with OK or stays open,
                    ' clears IsInitialised and refreshes.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Closes with Cancel straight away, discarding unsaved changes without asking first.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub

    End Class

End Namespace
