' Drives the remote server editor screen: hotkeys, field-change events, permission refresh and the
' Save and Cancel buttons, all reached through the shared configuration in _cfg. Each field-change
' handler marks the data binder dirty and then calls Main_RefreshControlPermissions. That method
' enables Save only when the form is dirty and Main_IsValid passes, and it switches the Cancel
' caption. RefreshState works out a new-or-edit state from whether RemoteServerID has a value and
' applies state permissions to a few controls. Event handlers send errors to _cfg.SetAbortAndClose
' and then call MainForm.ScreenCriticalError once the abort flag is set.
Imports QUAVIRA.Main.Screens.RemoteServer.Editor.Views
Imports System.Windows.Forms
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security

Namespace RemoteServer.Editor

' --Screen Functions--

Public Class BusinessLogic

#Region "Class Variables"

    ''' <summary>
    ''' Set once by the constructor and never replaced; every method reaches the fields, data
    ''' binder, dialog form and screen flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only RefreshState assigns this, so CurrentState shows the state as of the last RefreshState
    ''' call, not a live reading of RemoteServerID.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Dirty flag as seen by the previous Main_RefreshControlPermissions call; it starts False and
    ''' is updated only when the current dirty flag differs from it.
    ''' </summary>
    Private _mainFormChanged As Boolean

#End Region

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "KeyDown Handler"

    ''' <summary>
    ''' F7 and F8 both call _cfg.SelectNextControl, passing False for F7 and True for F8. F12 and
    ''' F11 only highlight the Save or Cancel button. Alt+S and Alt+C select the button and run its
    ''' click handler.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                ' Handle standard edit screen hotkeys.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The Visible check keeps Alt+S from saving while Save is disabled.
                    ' MainSaveButton_Click repeats the same check itself.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                        .Fields.MainSaveButton.Select()
                        ' Sender and event args are passed as Nothing, and neither click handler
                        ' reads them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch ex1 As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message.
            ' Any other exception is reported as errUnexpectedSystemError, with the exception
            ' passed in the third slot.
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            ' The test is on the abort flag, not on whether this call failed. If the flag was
            ' already set by earlier code, the critical-error path still runs here.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

    Public Sub AdminNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:3a85d058-0d48-481b-81fa-9bd48ebbaa58
        Try
            With _cfg.Fields
                ' Must come before the refresh, because Main_RefreshControlPermissions reads
                ' IsDirty to decide whether Save is enabled and which Cancel caption to show.
                _cfg.DataBinder.IsDirty = True
                ' Every change handler passes GridCellValidation as the interaction type,
                ' including these plain text-box handlers.
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub DisplayNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:4f39212f-dbad-44e7-8a74-e7c4db06296e
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub EmailSignatureTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:1b10391b-4cf9-4900-8bee-5faa24fea490
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same mark-dirty-then-refresh path as the text boxes, triggered by the toggle-state
    ''' event.
    ''' </summary>
    Public Sub IsSecureCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs) 'TagId:a134225a-d013-44f6-856b-a7afc48fe72a
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub LoginPasswordTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:8d159235-70d5-4be4-88e5-d9fc513ea339
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The port is one of the fields Main_IsValid checks for Nothing, so clearing it can disable
    ''' Save on this refresh.
    ''' </summary>
    Public Sub PortTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:67420a15-5b36-48fa-bd6e-0c0007c7f574
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub RootFolderTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:c101a941-efba-4cd4-8e49-c9187ca0744d
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ServerNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:347ef48f-d164-4dc3-9e41-18cc253cf3fe
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Main_IsValid also needs SelectedValue to have a value, so a cleared selection disables Save
    ''' here.
    ''' </summary>
    Public Sub ServerTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs) 'TagId:90c62293-c115-4d73-8c51-5c15c08a8052
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' UNCFolder is not checked by Main_IsValid, so changing it only marks the form dirty.
    ''' </summary>
    Public Sub UNCFolderTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:d6c7293b-941b-4122-bba0-9c7355a7d79b
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub UserNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs) 'TagId:fafddf5e-50db-47df-b88a-e466c27e1982
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridCellValidation)
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError,,ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#Region "Buttons"

#Region "Main Refresh Control Permission Handler"

    ''' <summary>
    ''' Works out button permissions from two inputs: the binder's dirty flag and Main_IsValid. It
    ''' only sets ModalPermissionType, leaving StatePermissionType to RefreshState.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            ' Read once so the tests below all use the same dirty value.
            Dim currChanged As Boolean = _cfg.DataBinder.IsDirty
            Dim mainIsValid As Boolean = True

            ' Validity is computed on every call, even when the form is clean.
            If Not Main_IsValid() Then
                mainIsValid = False
            End If

            Dim changedPermissionType As PermissionType
            Dim notChangedPermissionType As PermissionType

            'Check if the changed status of the form has changed since the last 
            'time around.
            '##################################################################
            If currChanged <> _mainFormChanged Then

                'Set the "since last time around" changed status to equal the
                'current changed status.
                _mainFormChanged = currChanged

                ' Choose different permission for changed and unchanged states
                If currChanged Then
                    changedPermissionType = PermissionType.Edit
                    notChangedPermissionType = PermissionType.Disabled
                Else
                    changedPermissionType = PermissionType.Visible
                    notChangedPermissionType = PermissionType.Visible
                End If
            End If

            ' TagId:4893996a-b85a-4b20-9a0d-69f4cc314129
            If currChanged AndAlso mainIsValid Then
                ' Example: the form is dirty but PortTextBox.Value is Nothing, so mainIsValid is
                ' False and Save is Disabled; once a port is entered, the next change event turns
                ' Save back to Visible.
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Visible
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' TagId:832300f7-c112-4f0e-97b7-21957132cb4d
            If Not currChanged Then
                ' A clean form gets the button's default caption back. A dirty form shows
                ' "&Cancel", whose ampersand marks the C used by the Alt+C hotkey in KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays Visible whether the form is dirty, clean, valid or not.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Visible

        End With

    End Sub
#End Region

    ''' <summary>
    ''' Stops at the first required field whose value is Nothing: admin name, port, server name,
    ''' server type and user name, in that order. The check looks only for Nothing, not at content.
    ''' Root folder, UNC folder, display name, email signature, login password and the secure flag
    ''' are never checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .AdminNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .PortTextBox.Value Is Nothing Then
                Return False
            End If
            If .ServerNameTextBox.Value Is Nothing Then
                Return False
            End If
            ' The combo box's SelectedValue is tested with HasValue rather than Is Nothing.
            If Not .ServerTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If .UserNameTextBox.Value Is Nothing Then
                Return False
            End If
        End With
        Return True
    End Function

#Region "State"

    ''' <summary>
    ''' The first argument is True when RemoteServerID has no value and the second when it has one,
    ''' so exactly one of the two is True.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Not (.RemoteServerID).HasValue, (.RemoteServerID).HasValue)
        End With

    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
            ' Stored before the resets so the Edit checks below read the fresh state.
            _currentState = Me.GetState
            ' Each control is reset first so that a state permission from an earlier call does not
            ' survive. Example: going from an existing record back to a new one leaves no stale
            ' Edit.
            .MainSaveButton.ControlPermissions.ResetState()
            .AdminNameTextBox.ControlPermissions.ResetState()
            .ServerTypeIDComboBox.ControlPermissions.ResetState()
            ' Only an existing record, where Edit is true, makes the admin name and server type
            ' editable. For a new record they keep whatever the reset left.
            If _currentState.Edit Then
                .AdminNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Edit
            End If
            If _currentState.Edit Then
                .ServerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Edit
            End If
            .AdminNameTextBox.ControlPermissions.ApplyPermissionType()
            .ServerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            ' Save is reset and applied but given no state permission of its own, so its modal
            ' permission from Main_RefreshControlPermissions decides it.
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(ErrorNumberEnum.errUnexpectedSystemError, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs) 'TagId:698431c9-bf33-4068-a4d4-ba6f7f83bdb7
        ' saveSuccessful is never changed in this method, so both outcome checks below depend only
        ' on what Main_Save returns.
        Dim nextRecord As Boolean = True
        Dim saveSuccessful As Boolean = True
        Dim displayResetMessage As Boolean = False

        With _cfg.Fields
            'Gracefully handle the button being disabled into which this control is tabbing.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Visible Then Exit Sub

            ' A False pre-save stops before Main_Save runs, and the screen is not refreshed.
            If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub
            nextRecord = _cfg.DataBinder.Main_Save()
            If nextRecord Then displayResetMessage = True
            If nextRecord And saveSuccessful Then
                ' Close-on-save ends the dialog with OK. Without close-on-save or reset-on-save,
                ' the screen is refreshed with the current RemoteServerID. If both close and reset
                ' flags are set, the dialog result is set and the reset block below still runs.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then

                        ' Cleared before Refresh so the refresh runs with the screen marked
                        ' uninitialised.
                        _cfg.IsInitialised = False
                        ' The refresh is handed the current RemoteServerID through
                        ' SpawnParameters, while the reset path below refreshes without setting
                        ' it.
                        _cfg.SpawnParameters.RemoteServerID = .RemoteServerID
                        _cfg.Refresh()
                    End If
                End If
            End If
            If nextRecord And saveSuccessful Then
                ' Runs after the close and reload branch above. With reset-on-save set, that
                ' branch skipped its reload, so this is the only refresh on that path.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets the Cancel result directly, without checking the dirty flag or the button's permission.
    ''' Only the Alt+C path in KeyDown tests for Visible first.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub
#End Region

#End Region

End Class

End Namespace
