' Drives an editor dialog for one client contact log record, working entirely through the
' Configuration passed to the constructor, which supplies the fields, data binder, dialog form and
' spawn parameters. Control change handlers mark the data binder dirty and call
' Main_RefreshControlPermissions, which sets the Save, Cancel and Delete buttons from the dirty
' flag, Main_IsValid and whether the record has an ID. Keyboard shortcuts and button clicks run
' save, cancel or delete, and a save either closes the dialog or reloads the screen. Handlers
' wrapped in Try route failures to SetAbortAndClose and then raise the screen's critical error
' through MainForm.
Option Explicit On

Imports CloudStreet
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace ContactLog_Client.Editor

    ''' <summary>
    ''' Holds no data of its own beyond the configuration and the last computed State; every read
    ''' and write of screen values goes through _cfg.Fields or _cfg.DataBinder.
    ''' </summary>
    Public Class BusinessLogic

#Region "Constructor and Instance Variables"

        ''' <summary>
        ''' The screen's shared configuration, set once in the constructor; every handler
        ''' dereferences it, so it must not be Nothing.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region 'Constructor and Instance Variables

#Region "Configuration Methods"

        ''' <summary>
        ''' Only stores the configuration; it subscribes to no events and touches no controls, so
        ''' wiring and initialisation happen elsewhere.
        ''' </summary>
        Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub 'Sub New

#End Region 'Configuration Methods

#Region "State and CRUDL Methods"

        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, and is replaced only there.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Read-only view of the state computed by the last RefreshState call; it is not recomputed
        ''' on read, so it can lag behind ContactLogID until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property 'CurrentState

#Region "Main Complete Contact Log Button Methods"

        ''' <summary>
        ''' Complete button handler; it holds no logic and forwards straight to the action method
        ''' through the configuration's BusinessLogic.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' The With block adds nothing here; the call goes through _cfg.BusinessLogic
                ' rather than Me, so it reaches whichever instance the configuration holds.
                _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)

            End With

        End Sub 'Main_CompleteContactLogButton_Click

#End Region 'Main Complete Contact Log Button Methods

#Region "KeyDown Method"

        ''' <summary>
        ''' Maps function keys and Alt shortcuts to navigation and button actions; each recognised
        ''' key returns at once, so a key press triggers at most one branch.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    'F7
                    If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                        ' F7 and F8 differ only in the Boolean passed to SelectNextControl, so
                        ' they move focus in opposite directions from the active control.
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), False)
                        Exit Sub
                    End If

                    'F8
                    If e.KeyCode = System.Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), True)
                        Exit Sub
                    End If

                    'F12
                    If e.KeyCode = System.Windows.Forms.Keys.F12 Then
                        ' F12 and F11 only highlight their buttons and do not run them; the Alt
                        ' shortcuts below are the ones that actually save or cancel.
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    'Alt+S
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
                        ' The shortcut is honoured only while the Save button is Editable, which
                        ' mirrors the guard at the top of MainSaveButton_Click so a disabled Save
                        ' cannot be forced from the keyboard.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Editable Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        ' Alt+S returns even when the permission check fails, so it never falls
                        ' through to later key checks.
                        Exit Sub
                    End If

                    'F11
                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    'Alt+C
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Editable Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch uEx As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, which are handed on unchanged.
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded with the fixed error type 19 and the exception
                ' object itself.
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                ' Runs after either catch or after normal completion; the critical error screen
                ' appears only when the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'KeyDown

#End Region 'KeyDown Method

#Region "Client ID TextChanged Method"

        ''' <summary>
        ''' Keeps the read-only client name in step with the client ID whenever the ID text changes.
        ''' </summary>
        Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' With an ID present, the name is fetched from the data layer on every change,
                    ' so each keystroke in the ID box causes a lookup.
                    If .ClientID.HasValue Then
                        .ClientNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        ' A cleared ID blanks the name rather than leaving the previous client's
                        ' name on screen.
                        .ClientNameTextBox.Value = Nothing
                    End If


                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ClientID_TextChanged

#End Region 'Client ID TextChanged Method

#Region "ActionByUIDComboBox SelectedValueChanged"

        ''' <summary>
        ''' Like the other change handlers below, marks the record dirty first and then recalculates
        ''' button permissions, so the Save button reacts to the edit immediately.
        ''' </summary>
        Public Sub ActionByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' The dirty flag must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads DataBinder.IsDirty to decide whether
                    ' Save is enabled.
                    _cfg.DataBinder.IsDirty = True

                    ' No interaction type and no grid name are passed, since this screen has only
                    ' the main button set.
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ActionByUIDComboBox_SelectedValueChanged

#End Region 'ActionByUIDComboBox SelectedValueChanged

#Region "ActionDateDatePicker ValueChanged"

        ''' <summary>
        ''' Marks the record dirty on every picker change; defaulting the action user and priority
        ''' happens later, in the Validated handler.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ActionDateDatePicker_ValueChanged

#End Region 'ActionDateDatePicker ValueChanged

#Region "ActionPriorityIDComboBox SelectedValueChanged"

        ''' <summary>
        ''' Priority changes count as edits, so they enable Save once the required fields are
        ''' filled.
        ''' </summary>
        Public Sub ActionPriorityIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ActionPriorityIDComboBox_SelectedValueChanged

#End Region 'ActionPriorityIDComboBox SelectedValueChanged

#Region "AddedByUIDComboBox SelectedValueChanged"

        ''' <summary>
        ''' The added-by user is one of the fields Main_IsValid requires, so choosing it can be what
        ''' turns Save on.
        ''' </summary>
        Public Sub AddedByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'AddedByUIDComboBox_SelectedValueChanged

#End Region 'AddedByUIDComboBox SelectedValueChanged

#Region "AddedDateTimeDateTimePicker ValueChanged"

        ''' <summary>
        ''' The added date and time is also required by Main_IsValid, so clearing it disables Save
        ''' on the same refresh.
        ''' </summary>
        Public Sub AddedDateTimeDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'AddedDateTimeDateTimePicker_ValueChanged

#End Region 'AddedDateTimeDateTimePicker ValueChanged

#Region "CompletedByUIDComboBox SelectedValueChanged"

        ''' <summary>
        ''' Changing the completing user marks the record dirty; the completion defaults are applied
        ''' elsewhere.
        ''' </summary>
        Public Sub CompletedByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'CompletedByUIDComboBox_SelectedValueChanged

#End Region 'CompletedByUIDComboBox SelectedValueChanged

#Region "CompletedDateTimeDateTimePicker ValueChanged"

        ''' <summary>
        ''' Fires for each picker change, including a value set by
        ''' Main_CompleteContactLogButton_Action if the picker raises ValueChanged for code
        ''' assignments.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'CompletedDateTimeDateTimePicker_ValueChanged

#End Region 'CompletedDateTimeDateTimePicker ValueChanged

#Region "ContactNameTextBox TextChanged"

        ''' <summary>
        ''' Contact name is optional, so this edit can enable Save but never disable it on its own
        ''' account.
        ''' </summary>
        Public Sub ContactNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ContactNameTextBox_TextChanged

#End Region 'ContactNameTextBox TextChanged

#Region "NotesTextBox TextChanged"

        ''' <summary>
        ''' Notes are required: Save stays disabled while NotesTextBox.Value is Nothing.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'NotesTextBox_TextChanged

#End Region 'NotesTextBox TextChanged

#Region "SubjectTextBox TextChanged"

        ''' <summary>
        ''' Subject is required in the same way as Notes.
        ''' </summary>
        Public Sub SubjectTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'SubjectTextBox_TextChanged

#End Region 'SubjectTextBox TextChanged

#Region "ActionDateDatePicker Validated"

        ''' <summary>
        ''' Applies the action defaults only once the user leaves the picker, not on every
        ''' intermediate value typed.
        ''' </summary>
        Public Sub ActionDateDatePicker_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields


                    ' HasTextChanged guards against rerunning the defaults when focus passes
                    ' through the picker with no edit.
                    If .ActionDateDatePicker.HasTextChanged Then
                        _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()
                        ' Resetting the previous text after the action means a second validation
                        ' with no further edit does nothing.
                        .ActionDateDatePicker.ResetPrevText()
                    End If


                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'ActionDateDatePicker_Validated

#End Region 'ActionDateDatePicker Validated

#Region "CompletedDateTimeDateTimePicker Validated"

        ''' <summary>
        ''' Same pattern as the action date: completion defaults are applied on leaving the picker
        ''' and only after a real change.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields


                    ' Only a changed completion date fills in the completing user.
                    If .CompletedDateTimeDateTimePicker.HasTextChanged Then
                        _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()
                        .CompletedDateTimeDateTimePicker.ResetPrevText()
                    End If


                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'CompletedDateTimeDateTimePicker_Validated

#End Region 'CompletedDateTimeDateTimePicker Validated

#Region "Refresh Main Control Permissions Methods"

        ''' <summary>
        ''' Recomputes button permissions from the current dirty flag and validity; every change
        ''' handler calls it, so it must stay cheap and free of side effects on field values.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

            ' A VB Static local in an instance method is kept per instance, so this holds the
            ' dirty flag seen at the previous call on this editor.
            Static lastIsDirty As Boolean

            Dim editPermission As WinForms.Security.PermissionType
            Dim addPermission As WinForms.Security.PermissionType

            With _cfg.Fields

                ' Read once so every decision below uses the same value even if the binder changes
                ' during the refresh.
                Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                'Main Save Button
                If Not Main_IsValid() Then
                    isValid = False
                End If

                ' The two permission locals are assigned only when the dirty flag flips since the
                ' last call; on calls where it is unchanged they keep their default values.
                If currentIsDirty <> lastIsDirty Then

                    lastIsDirty = currentIsDirty
                    If currentIsDirty Then
                        editPermission = WinForms.Security.PermissionType.ReadOnly
                        addPermission = WinForms.Security.PermissionType.Disabled
                    Else
                        editPermission = WinForms.Security.PermissionType.Editable
                        addPermission = WinForms.Security.PermissionType.Editable
                    End If

                End If

                ' Save needs both an edit and valid data; for example dirty with Subject still
                ' Nothing gives Disabled, and dirty with all four required fields set gives
                ' Editable.
                If currentIsDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Editable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If

                ' While dirty the caption becomes Cancel, whose ampersand marks C as the mnemonic
                ' that matches the Alt+C branch in KeyDown; a clean screen restores the button's
                ' own default caption.
                If Not currentIsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always left Editable so the dialog can be dismissed whatever the state
                ' of the data.
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Editable

                'Main Delete Button
                If .ContactLogID.HasValue Then
                    ' Delete is offered only for a record that already has an ID; a new, unsaved
                    ' record cannot be deleted.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Editable
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If

            End With

        End Sub 'Main_RefreshControlPermissions

        ''' <summary>
        ''' Checks the four required fields in turn and returns False on the first that is missing,
        ''' so the order does not change the result.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' The combo box and picker tests use HasValue, so a cleared selection fails even
                ' though the control exists.
                If Not .AddedByUIDComboBox.SelectedValue.HasValue Then Return False

                If Not .AddedDateTimeDateTimePicker.Value.HasValue Then Return False

                ' Only Nothing fails the text checks; any non-Nothing string passes here.
                If .NotesTextBox.Value Is Nothing Then Return False

                If .SubjectTextBox.Value Is Nothing Then Return False

                Return True

            End With

        End Function 'Main_IsValid

        ''' <summary>
        ''' Builds the state solely from ContactLogID: the first argument is True for a new record
        ''' and the second True for an existing one, so the two are always opposite.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                ' For example, a freshly opened add screen with no ID gives State(True, False),
                ' and after a save that assigns an ID it gives State(False, True).
                Return New State(Not .ContactLogID.HasValue, .ContactLogID.HasValue)
            End With

        End Function 'GetState

        ''' <summary>
        ''' Recomputes CurrentState and then resets and reapplies the Save and Delete permissions so
        ''' the buttons reflect the new state.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    ' Both buttons are reset before either is reapplied, so neither applies a
                    ' permission based on stale state.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch uEx As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(uEx.ErrorType, uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub 'RefreshState

#End Region 'Refresh Main Control Permissions Methods

#Region "Button Methods"

        ''' <summary>
        ''' Saves only when the Save button is Editable and the binder's pre-save checks pass, then
        ''' closes the dialog, reloads the saved record or resets the screen depending on the
        ''' configuration flags.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim saveSuccessful As Boolean = True
            Dim redirectOnSuccess As Boolean = True
            Dim releaseRowLock As Boolean = False

            With _cfg.Fields

                ' This guard also covers the Alt+S path in KeyDown, which calls this method with
                ' Nothing arguments.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Editable Then Exit Sub

                'Fires PreSave method and only proceeds with save if successful (IsValid checks)
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Main_Save's result decides everything that follows; on a failed save the screen
                ' is left exactly as the user had it.
                saveSuccessful = _cfg.DataBinder.Main_Save()

                If saveSuccessful Then releaseRowLock = True

                If saveSuccessful And redirectOnSuccess Then
                    ' With IsCloseOnSave set, returning OK on the dialog form closes it with a
                    ' success result for the caller.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then

                        'Reinitialise with saved ContactLog ID
                        _cfg.IsInitialised = False
                        ' Copying the now-saved ID into the spawn parameters before Refresh makes
                        ' the reload open the record just saved rather than an empty one.
                        _cfg.SpawnParameters.ContactLogID = .ContactLogID
                        _cfg.Refresh()

                    End If
                End If

                ' A reset-on-save refresh does not copy the ID, so the screen reloads with
                ' whatever the spawn parameters already hold; if IsCloseOnSave is also set, this
                ' refresh runs after DialogResult has been set.
                If (saveSuccessful And redirectOnSuccess) AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With

        End Sub 'MainSaveButton_Click

        ''' <summary>
        ''' Returns Cancel from the dialog straight away with no prompt about unsaved changes, even
        ''' when the record is dirty.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With

        End Sub 'CancelButton_Click

        ''' <summary>
        ''' Asks for confirmation before deleting and closes the dialog only when the binder reports
        ''' success.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' Any answer other than Yes leaves the record and the dialog untouched.
                If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then

                    Dim deleteSuccessful As Boolean = False

                    deleteSuccessful = _cfg.DataBinder.Delete()

                    ' A failed delete leaves the dialog open so the user still sees the record.
                    If deleteSuccessful Then _cfg.DialogForm.DialogResult = DialogResult.OK

                End If

            End With

        End Sub 'DeleteButton_Click

#End Region 'Button Methods

#Region "Other Action Methods"

        ''' <summary>
        ''' Fills in defaults once an action date is entered, never overwriting a value the user
        ''' already chose.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged_Action()

            With _cfg.Fields

                If Not .ActionByUIDComboBox.SelectedValue.HasValue Then
                    ' An empty action-by user defaults to whoever is logged in.
                    .ActionByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If

                If Not .ActionPriorityIDComboBox.SelectedValue.HasValue Then
                    ' An empty priority defaults to the fixed ID 3.
                    .ActionPriorityIDComboBox.SelectedValue = 3
                End If

            End With

        End Sub 'ActionDateDatePicker_ValueChanged_Action

        ''' <summary>
        ''' Mirrors the action defaults for completion: an empty completing user becomes the current
        ''' user.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_ValueChanged_Action()

            With _cfg.Fields

                If Not .CompletedByUIDComboBox.SelectedValue.HasValue Then
                    .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If

            End With

        End Sub 'CompletedDateTimeDateTimePicker_ValueChanged_Action

        ''' <summary>
        ''' Marks the log complete by stamping the completion time and, if none is chosen, the
        ''' current user as completer.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Action(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' The completion time is always overwritten, even if a completion date was already
                ' set, using RENNONOR.SysDateTime rather than the local clock.
                .CompletedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime

                ' Unlike the timestamp, the completing user is only filled when empty, so a user
                ' chosen earlier is kept.
                If Not .CompletedByUIDComboBox.SelectedValue.HasValue Then
                    .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If

            End With

        End Sub 'Main_CompleteContactLogButton_Action

#End Region 'Other Action Methods

#End Region 'State and CRUDL Methods

    End Class 'BusinessLogic

End Namespace 'QUAVIRA.Main.Screens.ContactLog_Client.Editor
