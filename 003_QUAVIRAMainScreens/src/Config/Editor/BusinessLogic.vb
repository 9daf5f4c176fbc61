' Event logic for a configuration editor screen: keyboard shortcuts, change handlers for its text
' boxes and date pickers, validation, state refresh, and the save and cancel actions. Every method
' reaches the screen through the shared _cfg object, which supplies the fields, the data binder,
' the dialog form and the abort machinery. Each change handler sets DataBinder.IsDirty and then
' calls Main_RefreshControlPermissions, which reads that flag and Main_IsValid to decide whether
' Save is enabled and what the Cancel button says. Saving runs Main_PreSave and then Main_Save,
' and afterwards either closes the dialog or re-initialises and refreshes the screen. Most
' handlers pass caught errors to SetAbortAndClose and then, in Finally, hand a flagged abort to
' MainForm.ScreenCriticalError.
Imports CloudStreet.DAL
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.BLL
Imports QUAVIRA.BLL.BaseClasses
Imports QUAVIRA.BLL.Enums
Imports QUAVIRA.Common
Imports QUAVIRA.Main.Screens.Commission_Rates.Listing
Imports QUAVIRA.Common.Structures


Namespace Config.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' The screen configuration supplied by the constructor; nothing in this class replaces it,
        ''' so all handlers work on the same screen for the object's lifetime.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stays Nothing until RefreshState has run, because RefreshState is the only place here
        ''' that assigns its backing field.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        '============================================================================================================='

        Public Sub New(config As Configuration)
            ' The reference is stored without a null check, and every later method dereferences
            ' it.
            _cfg = config
        End Sub

        ''' <summary>
        ''' Handles one key press per call, and each matched branch exits at once. F7 and F8 both
        ''' move focus from the screen's active control, passing False and True respectively. F12
        ''' and F11 only highlight the Save and Cancel buttons. Alt+S and Alt+C act only when the
        ''' matching button's current permission is exactly enabled, so a disabled or temporarily
        ''' enabled button ignores the shortcut.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then

                        'cycle round the screen
                        _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), False)

                        Exit Sub

                    ElseIf e.KeyCode = Keys.F8 Then

                        'cycle round the screen
                        _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), True)

                        Exit Sub

                    ElseIf e.KeyCode = Keys.F12 Then ' Highlight the save button 

                        _cfg.Fields.MainSaveButton.Highlight()

                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' trap ALT+S
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.enabled Then

                            ' Focus moves to the button before its click handler runs with Nothing
                            ' for sender and args. MainSaveButton_Click and CancelButton_Click
                            ' read neither argument, so this call behaves like a mouse click.
                            .Fields.MainSaveButton.Select()

                            ' The call goes through the configuration's BusinessLogic reference
                            ' rather than Me. MainSaveButton_Click repeats the permission check
                            ' itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If

                        Exit Sub

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' trap ALT+C
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.enabled Then

                            .Fields.MainCancelButton.Select()

                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If

                        Exit Sub

                    End If

                End With

            Catch ex1 As Common.Structures.ScreenDataException

                ' A ScreenDataException keeps its own error type, parameter text and user message.
                ' Any other exception is recorded as unidentifiedFormError with the exception
                ' attached.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                ' Finally also runs on every Exit Sub path above. It only escalates to the main
                ' form when one of the catches, or earlier code, has set the abort flag.
                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Like every change handler below, this ignores sender and the new value. Any edit, even
        ''' retyping the original text, leaves the record dirty until the next save or refresh
        ''' resets the binder.
        ''' </summary>
        Public Sub BankDetailsTextTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' The flag must be set before the refresh call, because
                    ' Main_RefreshControlPermissions reads IsDirty. In the other order, the
                    ' buttons would reflect the previous dirty state.
                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub CompanyFooterTextTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' No numeric check happens on this change, and Main_IsValid does not test this field, so
        ''' non-numeric text still leaves Save enabled here.
        ''' </summary>
        Public Sub CriticalStockLevelPercentTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' This is the same dirty-and-refresh pattern, here driven by the picker's ValueChanged
        ''' event.
        ''' </summary>
        Public Sub CurrentDateTimeDateTimePicker_ValueChanged( _
                        sender As Object, _
                        e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()

                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


        Public Sub PurchaseOrderEmailCCTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub RRPMarginTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' This date is one of the two values Main_IsValid requires. If it becomes empty, the
        ''' refresh below disables Save even though the record is dirty.
        ''' </summary>
        Public Sub SageFromDateDatePicker_ValueChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Unlike the from-date, an empty to-date does not block saving, because Main_IsValid never
        ''' reads it.
        ''' </summary>
        Public Sub SageToDateDatePicker_ValueChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Changing this address only marks the record dirty; no address format check is made
        ''' anywhere in this class.
        ''' </summary>
        Public Sub TestEmailAddressTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


        ''' <summary>
        ''' This follows the same pattern as BankDetailsTextTextBox_TextChanged, but it is wired to
        ''' a separate field.
        ''' </summary>
        Public Sub WWAgencyBankDetailsTextTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' This follows the same pattern as CompanyFooterTextTextBox_TextChanged, but it is wired
        ''' to a separate field.
        ''' </summary>
        Public Sub WWAgencyCompanyFooterTextTextBox_TextChanged( _
                        sender As System.Object, _
                        e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'standard screen post control amended logic:
                    Main_RefreshControlPermissions()
                End With

            Catch ex1 As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ScreenErrorType.unidentifiedFormError, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Recomputes the buttons from two inputs: the binder's dirty flag and Main_IsValid. The
        ''' Save modal permission becomes enabled only when both are true. The Cancel caption
        ''' follows the dirty flag, and Cancel is always left enabled. Unlike the handlers, this
        ''' method has no Try block, so its exceptions surface in the caller's catch.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = Nothing, Optional ByVal gridName As String = Nothing)

            ' Used to record if changes to the record have been made.
            Static priorIsDirty As Boolean

            Dim isDirty As Boolean

            With _cfg.Fields

                ' store the current state of the IsDirty flag            
                isDirty = _cfg.DataBinder.IsDirty

                ' pre assume the data entered is valid. 
                Dim dataIsValid As Boolean = True

                ' then check for invalid data
                If (Not Me.Main_IsValid()) Then
                    ' Main_IsValid stops at the first missing value, so at most two checks run.
                    dataIsValid = False
                End If

                ' If the previous state does not match the current state
                ' then toggle the permissions to reflect reality
                Dim newSavePermission As PermissionType
                Dim newCancelPermission As PermissionType

                ' priorIsDirty is a Static local that keeps its value between calls on this
                ' instance and starts False. The first call that sees a dirty record therefore
                ' counts as a change of state.
                If isDirty <> priorIsDirty Then
                    priorIsDirty = isDirty
                    If isDirty Then
                        newSavePermission = PermissionType.temporarilyEnabled
                        newCancelPermission = PermissionType.enabledOffline
                    Else
                        newSavePermission = PermissionType.enabled
                        newCancelPermission = PermissionType.enabled
                    End If
                End If

                ' Only enable the save button if the data is dirty and valid. Otherwise disable it
                If (isDirty AndAlso dataIsValid) Then
                    ' Save is live only when there are edits and Main_IsValid passes; any other
                    ' case leaves it Disabled.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.enabled
                Else
                    ' Example: the record is dirty, ConfigID has a value, and the from-date is
                    ' empty. Then isDirty=True and dataIsValid=False, so Save is Disabled while
                    ' Cancel still reads "&Cancel".
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' only show the Cancel caption if the record is dirty
                If (isDirty) Then
                    ' The ampersand makes C the button's mnemonic letter. KeyDown also traps Alt+C
                    ' directly.
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    ' When nothing is dirty, the button goes back to its default caption rather
                    ' than a fixed string.
                    .MainCancelButton.ResetCaption()
                End If

                ' Cancel is set enabled on every call, whatever the dirty or valid state.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.enabled

            End With

        End Sub

        ''' <summary>
        ''' Returns true if the data entered is valid
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' A missing ConfigID fails validation. GetState uses the same test to choose
                ' between its two flags.
                If Not .ConfigID.HasValue Then Return False

                If Not .SageFromDateDatePicker.Value.HasValue Then Return False

                Return True

            End With

        End Function

        Protected Function GetState() As State

            With _cfg.Fields

                ' The two arguments are always opposites: with no ConfigID the first is True and
                ' the second False, and with a ConfigID the reverse.
                Return New State(Not .ConfigID.HasValue, .ConfigID.HasValue)

            End With

        End Function

        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' The state is captured first. Then the Save button's permissions are reset
                    ' and re-applied in that order, so the apply step works from the reset state.
                    _currentState = GetState()

                    ' reset the save button state
                    .MainSaveButton.ControlPermissions.ResetState()

                    ' call the appropriate screen refresh method
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch dse As ScreenDataException

                _cfg.SetAbortAndClose(dse.ErrorType, dse.Message, , dse.ParameterText, dse.UserErrorMessage)

            Catch ex As Exception

                ' Here the error type is left to the parameter's default, whereas the change
                ' handlers pass unidentifiedFormError explicitly.
                _cfg.SetAbortAndClose(, , ex)

            Finally

                If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Runs for both a real click and Alt+S. Nothing happens unless the button's current
        ''' permission is exactly enabled and Main_PreSave returns True. Main_Save's result then
        ''' decides whether the close, refresh or reset steps run.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim isValid As Boolean = True
            Dim exceptions As Boolean = True
            Dim dataChanged As Boolean = False

            With _cfg.Fields

                ' This guard repeats inside the handler, so a direct click on a button that is not
                ' enabled does nothing even though KeyDown's check was skipped.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.enabled Then Exit Sub

                ' run pre save validation
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' the main save routine - used in modes add and edit
                isValid = _cfg.DataBinder.Main_Save()

                If isValid Then dataChanged = True

                ' Close-on-save sets DialogResult to OK, which closes a modally shown dialog.
                ' Otherwise, unless reset-on-save is set, the screen is re-initialised and
                ' refreshed on the same record.
                If isValid And exceptions Then
                    ' Check the AutoClose On Save Property
                    If _cfg.IsCloseOnSave Then

                        ' if set to close then close the form on save
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    ElseIf Not _cfg.IsResetOnSave Then

                        ' the default action is to refresh on save               
                        _cfg.IsInitialised = False
                        ' The saved ConfigID is copied into the spawn parameters before Refresh,
                        ' so the reload shows the record just saved.
                        _cfg.SpawnParameters.ConfigID = .ConfigID
                        _cfg.Refresh()

                    End If
                End If

                ' reset on close overrides any refresh operation
                If isValid And exceptions AndAlso _cfg.IsResetOnSave Then
                    ' This reset runs without copying ConfigID into the spawn parameters. It also
                    ' runs when close-on-save is set, so with both flags True the dialog result is
                    ' set and the screen refreshes as well.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With

        End Sub

        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields
                ' Cancelling sets DialogResult to Cancel straight away, with no dirty check or
                ' prompt, so unsaved edits are dropped.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With

        End Sub

    End Class

End Namespace
