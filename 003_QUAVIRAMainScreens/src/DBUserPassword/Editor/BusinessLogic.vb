' Drives a dialog where the signed-in user changes their database password. Edits in the three
' password boxes mark the data binder dirty and re-evaluate whether Save is enabled, and the
' keyboard handler maps function keys and Alt shortcuts onto the same save and cancel paths.
' Saving runs in a fixed order: the button permission, the binder's pre-save check, a pre-save
' step that checks the current password against the database and compares the entries, the binder
' save, closing or refreshing the screen, and then a post-save step that changes the server login
' password and reconnects with it. Handled errors set the configuration's abort-and-close flag,
' which each finally block turns into a critical screen error.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports System.Windows.Forms
Imports System.Windows
Imports System

Namespace DBUserPassword.Editor

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration and the cached state. Fields, the data
    ''' binder and the dialog form are all reached through _cfg, and the save and cancel handlers
    ''' are invoked through _cfg.BusinessLogic rather than Me.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration, set once in the constructor. It gives access to the fields,
        ''' data binder, dialog form and the abort-and-close flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " State "

        ''' <summary>
        ''' Last state computed by GetState. It keeps its default value until RefreshState first
        ''' runs.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region " KeyDown "

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through the controls. F11 and F12 only
        ''' highlight Cancel and Save, while Alt+C and Alt+S run the cancel and save handlers, but
        ''' only when that button's current permission is Enabled. Each matched key returns at once;
        ''' any other key has no effect.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    If (e.KeyCode = Keys.F7) Then
                        'Move focus to previous control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Return

                    ElseIf (e.KeyCode = Keys.F8) Then
                        'Move focus to next control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Return

                    ElseIf (e.KeyCode = Keys.F12) Then

                        'Main Save 
                        .Fields.MainSaveButton.Highlight()
                        Return

                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then

                        'Main Save 
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Return

                    ElseIf (e.KeyCode = Keys.F11) Then

                        'Main Cancel button
                        .Fields.MainCancelButton.Highlight()
                        Return

                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then

                        'Main Cancel button
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return

                    End If

                End With

            Catch sde As QUAVIRA.Common.Structures.ScreenDataException
                ' A screen data exception supplies its own error type and user message. Any other
                ' exception is recorded under error code 19 together with the exception, and in
                ' both cases the finally block reports the critical error.
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

#End Region

#Region " User_Interaction Event Handlers "

        ''' <summary>
        ''' All three password boxes share this handler body. Any edit marks the binder dirty and
        ''' refreshes permissions, so Save becomes Enabled once all three boxes hold a value and the
        ''' Cancel caption switches to &amp;Cancel.
        ''' </summary>
        Public Sub Confirm_New_PasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Value, Nothing)
                End With
            Catch sde As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub 'Confirm_New_PasswordTextBox_TextChanged

        Public Sub Enter_Current_PasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Value, Nothing)
                End With
            Catch sde As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub 'Enter_Current_PasswordTextBox_TextChanged

        Public Sub UserPasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Value, Nothing)
                End With
            Catch sde As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub 'UserPasswordTextBox_TextChanged

#End Region

#Region " Tab Control Permissions "

        ''' <summary>
        ''' Save is Enabled only when the binder is dirty and Main_IsValid passes; otherwise it is
        ''' left Visible, which the save handler and Alt+S treat as not clickable. For example,
        ''' after typing into one box only, IsDirty is True but Main_IsValid is False, so Save stays
        ''' Visible. Cancel is always Enabled; its caption is reset while clean and becomes
        ''' &amp;Cancel once dirty.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields
                Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim canSave As Boolean = True

                If Not Me.Main_IsValid() Then
                    canSave = False
                End If

                'If the state ISDIRTY has changed, adjust the permission for CANCEL 
                Dim lastStateCancel As PermissionType
                Dim lastStateSave As PermissionType
                Static lastStateIsDirty As Boolean
                If currentIsDirty <> lastStateIsDirty Then
                    lastStateIsDirty = currentIsDirty
                    If currentIsDirty Then
                        lastStateCancel = PermissionType.EnabledHighlighted
                        lastStateSave = PermissionType.Visible
                    Else
                        lastStateCancel = PermissionType.Enabled
                        lastStateSave = PermissionType.Enabled
                    End If
                End If

                'Activate SAVE when dirty and savable.
                If Not currentIsDirty OrElse Not canSave Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Visible
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                End If

                'Set the button text to Exit or Cancel depending on whether the object is dirty
                If Not currentIsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub 'Main_RefreshControlPermissions


#End Region

#Region " Main Tab "

        ''' <summary>
        ''' Checks only that each of the three boxes has a value. Whether the passwords match, are
        ''' correct or differ from each other is checked later by Main_PreSave_Action when Save is
        ''' clicked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                'Confirm_New_Password
                If (.Confirm_New_PasswordTextBox.Value Is Nothing) Then Return False 'Confirm_New_PasswordTextBox must be mapped to a table column, perhaps a more specific DataMapAttribute is needed.

                'Enter_Current_Password
                If (.Enter_Current_PasswordTextBox.Value Is Nothing) Then Return False 'Enter_Current_PasswordTextBox must be mapped to a table column, perhaps a more specific DataMapAttribute is needed.

                'UserPassword
                If (.UserPasswordTextBox.Value Is Nothing) Then Return False 'UserPasswordTextBox must be mapped to a table column, perhaps a more specific DataMapAttribute is needed.

            End With

            Return True 'All checks passed
        End Function

#End Region

#Region " Data State Management "

#Region " Get State "

        ''' <summary>
        ''' A screen with no DBUserID is reported as new, so IsNew and IsNotNew are always opposite.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(IsNew:=Not .DBUserID.HasValue, IsNotNew:=.DBUserID.HasValue)
            End With
        End Function

#End Region

#Region " Refresh State "

        ''' <summary>
        ''' Recomputes the cached state, then resets the Save button's permissions and applies them
        ''' so its appearance follows the new state.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'Get the current state
                    _currentState = GetState()

                    'Apply state to buttons
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch sde As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(sde.ErrorType), sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

#End Region

#End Region

#Region " Main Save "

        ''' <summary>
        ''' Each guard below returns before Main_Save is called, so a wrong current password or
        ''' mismatched entries stop the save before the binder writes anything. Only after the
        ''' binder save succeeds is the screen closed or refreshed and the login password changed.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim isSuccessful As Boolean = True
            Dim isTabSuccess As Boolean = True
            Dim isGridSuccess As Boolean = False

            With _cfg.Fields


                'Check permissions
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled) Then Return

                'Other reasons save might be blocked?
                If (Not _cfg.DataBinder.Main_PreSave()) Then Exit Sub

                'Custom code to execute before saving
                If (Not _cfg.BusinessLogic.Main_PreSave_Action()) Then Exit Sub

                'Save the Main tab?
                isTabSuccess = _cfg.DataBinder.Main_Save

                ' A failed binder save still reaches Main_PostSave_Action below, which then
                ' returns at once without touching the login.
                If isTabSuccess Then
                    isGridSuccess = True
                End If

                ' Did the save succeed on ALL tabs/grids
                If (isTabSuccess And isSuccessful) Then
                    ' With close-on-save, the dialog result is set to OK here, yet
                    ' Main_PostSave_Action below still runs in this same call. Without close or
                    ' reset, the screen is reinitialised with the same DBUserID so it reloads the
                    ' saved user.
                    If (_cfg.IsCloseOnSave) Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.DBUserID = .DBUserID
                        _cfg.Refresh()
                    End If
                End If

                _cfg.BusinessLogic.Main_PostSave_Action(isTabSuccess)

                ' With reset-on-save, the refresh happens only after the post-save step has read
                ' the typed passwords.
                If (isTabSuccess And isSuccessful) Then
                    ' Clean everything for the next screen opening.
                    If (_cfg.IsResetOnSave) Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With
        End Sub

#End Region

#Region " Cancel button "

        ''' <summary>
        ''' Only sets the dialog result. Nothing is saved or reverted here, and there is no dirty
        ''' check or confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                'Just close the screen
                _cfg.DialogForm.DialogResult = DialogResult.Cancel

            End With
        End Sub 'CancelButton_Click

#End Region

#Region "Post Initialisation"

        ''' <summary>
        ''' The label wording follows the signed-in user's temporary-password flag.
        ''' Main_PostSave_Action clears that flag after a successful change and reconnect.
        ''' </summary>
        Friend Sub PostInitialise_Action()
            With _cfg.Fields
                If WFSV.CurrentUser.IsTemporaryPassword Then
                    .Enter_Current_PasswordTextBox_Label.Caption = "Enter Temporary Password: *"
                Else
                    .Enter_Current_PasswordTextBox_Label.Caption = "Enter Current Password: *"
                End If
            End With
        End Sub

#End Region

#Region " Pre-Save Business Logic "

        ''' <summary>
        ''' Shows a message and returns False at the first failing check, in this order: the check
        ''' procedure failed, its return value is missing or below 1, the new and confirmation
        ''' entries differ, or the new entry equals the current one. Example: current abc, new xyz,
        ''' confirm xyz and a return value of 1 pass every check and return True.
        ''' </summary>
        Friend Function Main_PreSave_Action() As Boolean

            With _cfg.Fields

                'Verify that old password is correct 
                Dim checkPasswordResult As ProcResult = RENNONOR.DataLayer.DBUser_CheckPassword.Execute(.DBUserID, _
                                                                                           .Enter_Current_PasswordTextBox.Value, _
                                                                                           Nothing)
                If (Not checkPasswordResult.Success) Then
                    ' Only non-validation failures are logged; the user sees the procedure's
                    ' message either way.
                    If (checkPasswordResult.IsNotValidation) Then MainForm.LogScreenProcResultError(checkPasswordResult)
                    MessageBoxHelper.ShowOK(checkPasswordResult.UserErrorMessage(Nothing, Nothing), False)
                    Return False
                End If

                'Invalid password if the query returns 0
                If (checkPasswordResult.ReturnValue Is Nothing) OrElse (checkPasswordResult.ReturnValue < 1) Then
                    MessageBoxHelper.ShowOK("The current password is incorrect", False)
                    Return False
                End If

                'Verify New & confirmed passwords
                If (.UserPasswordTextBox.Value <> .Confirm_New_PasswordTextBox.Value) Then
                    MessageBoxHelper.ShowOK("The passwords you entered do not match", False)
                    Return False
                End If

                'Verify new/old passwords are different
                If (.UserPasswordTextBox.Value = .Enter_Current_PasswordTextBox.Value) Then
                    MessageBoxHelper.ShowOK("The new password must be different from the current password", False)
                    Return False
                End If

            End With


            Return True
        End Function

#End Region


#Region " Post-Save Business Logic "

        ''' <summary>
        ''' Runs after the binder save. It changes the server login password, closes the app
        ''' connection and reopens it on the same server and database with the new credentials. A
        ''' critical change error or a failed reconnect logs the user out with a message and returns
        ''' False. On success it clears the temporary-password flag and shows a confirmation.
        ''' </summary>
        Friend Function Main_PostSave_Action(isTabSuccess As Boolean) As Boolean

            With _cfg.Fields

                ' For everything below, only do it if the 
                ' save worked
                If (Not isTabSuccess) Then Return True


                ' The login name is the app namespace, an underscore, then the user name; for
                ' example, namespace APP and user user1 give APP_user1. The same name is used for
                ' both the change and the reconnect.
                Dim loginName As String = RENNONOR.AppNamespace + "_" + .UserNameTextBox.Value
                Dim newPassword As String = .Confirm_New_PasswordTextBox.Value
                Dim oldPassword As String = .Enter_Current_PasswordTextBox.Value
                Dim result As JobHelperResult = ChangeUserPassword(loginName, newPassword, oldPassword)

                ' Check whether we succeeded, otherwise we might need to log out
                If (Not result.IsCriticalError) Then
                    ' Close the main database connection
                    RENNONOR.DataLayer.CloseConn()

                    ' try to reconnect with the user
                    If (Not RENNONOR.DataLayer.OpenConn(RENNONOR.DataLayer.DBConnection.AppDbCredentials.Server, RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database, loginName, newPassword)) Then
                        ' Reached when reopening with the new password fails. The old connection
                        ' is already closed at this point, so the user is logged out.
                        MainForm.PerformLogOut(String.Format("{0} attempting to log in with the new password. Click 'OK' to close {1}", "An error occurred while", QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName), False)
                        Return False
                    Else
                        ' Here we can put the temporary password to false!
                        WFSV.CurrentUser.IsTemporaryPassword = False
                    End If

                    MessageBoxHelper.ShowOK("Your Password has been successfully changed", False)
                Else
                    MainForm.PerformLogOut(String.Format("{0} updating the password: ", "An error occurred while") + result.CriticalErrorMessage, False)
                    Return False
                End If

                Return True
            End With

        End Function

        ''' <summary>
        ''' On Azure the change goes through the security helper, which takes the old password
        ''' before the new one. Elsewhere an ALTER LOGIN statement with OLD_PASSWORD runs directly.
        ''' A failure on either path returns a result that carries only the error message; success
        ''' returns one with no message.
        ''' </summary>
        Private Function ChangeUserPassword(ByVal loginName As String, ByVal newPassword As String, ByVal oldPassword As String) As JobHelperResult
            If RENNONOR.DataLayer.IsAzure Then
                Dim result As JobHelperResult = SecurityHelper.ChangeUserPassword(loginName, oldPassword, newPassword)
                If result.IsCriticalError Then
                    Return New JobHelperResult(result.CriticalErrorMessage, Nothing, False, Nothing, Nothing)
                End If
            Else
                ' The login name sits inside brackets, so each ] is doubled; the passwords sit
                ' inside N'...' literals, so each ' is doubled. For example, the password it's
                ' becomes N'it''s'.
                Dim sql = String.Format("ALTER LOGIN [{0}] WITH PASSWORD = N'{1}' OLD_PASSWORD=N'{2}'", Replace(loginName, "]", "]]"), Replace(newPassword, "'", "''"), Replace(oldPassword, "'", "''"))
                Dim result = RENNONOR.DataLayer.ExecuteSqlCommand(sql, Nothing, True)
                If Not result.Success Then
                    ' As in the pre-save check, validation failures are not logged. The user error
                    ' message becomes the message of the returned result.
                    If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
                    Return New JobHelperResult(result.UserErrorMessage(Nothing, Nothing), Nothing, False, Nothing, Nothing)
                End If
            End If
            Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
        End Function

#End Region

    End Class

End Namespace
