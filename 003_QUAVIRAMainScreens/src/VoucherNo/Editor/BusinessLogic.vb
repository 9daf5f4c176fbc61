' Drives the gift-voucher picker dialog through its keyboard shortcuts, search box events, Save
' and Cancel rules, and the Select and Cancel actions. Typing in the search box marks the data
' dirty. Leaving the search box runs the voucher lookup in CustomMethods, which fills the detail
' fields and then calls Main_RefreshControlPermissions, so Save is enabled only once a voucher has
' been found. Save either closes the dialog with OK or reinitialises the screen through
' Configuration.Refresh, depending on the IsCloseOnSave and IsResetOnSave flags. Each event
' handler routes failures into the configuration's abort flag and then shows the critical screen
' error.
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common
Imports Security = CloudStreet.WinForms.Security

Namespace VoucherNo.Editor
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced on every RefreshState call; other code reads it through CurrentState.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " Screen "

        ''' <summary>
        ''' Maps function keys and Alt shortcuts onto focus moves and the two buttons. The branches
        ''' are tried in order and only the first match acts.
        ''' </summary>
        Public Sub KeyDown(e As Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' F7 moves focus to the previous tab stop and F8 to the next one.
                    ' SelectNextControl wraps, so F8 on the last control lands on the first.
                    If e.KeyCode = Windows.Forms.Keys.F7 Then '7:118 
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then '8:119 
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then '12:123 
                        ' F12 and F11 only highlight their button; neither one runs any click
                        ' logic.
                        .Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.S) Then '83:115  S
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then '11:122 
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.C) Then '67:99  C
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch eDataError As ScreenDataException
                _cfg.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " Owner Controls "

        ''' <summary>
        ''' Any keystroke in the search box marks the data dirty and recomputes permissions at once.
        ''' Save still stays disabled until the detail fields hold a found voucher.
        ''' </summary>
        Sub SearchTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.UserAction)
                End With
            Catch eDataError As ScreenDataException
                _cfg.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs the voucher lookup when focus leaves the search box. A failed lookup becomes a
        ''' ScreenDataException and aborts the screen. A successful result that carries a message is
        ''' shown in an OK box, and the screen carries on.
        ''' </summary>
        Sub SearchTextBox_Validated(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    ' HasTextChanged stops the lookup from repeating when focus leaves without a
                    ' new edit.
                    If .SearchTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then
                            Throw New ScreenDataException(_cfg.CustomMethodResult)
                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                        ' Marks the current text as seen, so the next validation searches again
                        ' only after a further edit. An exception thrown above skips this reset.
                        .SearchTextBox.ResetPrevText()

                    End If
                End With
            Catch eDataError As ScreenDataException
                _cfg.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " Main Functions "

        ''' <summary>
        ''' Recomputes Save and Cancel from the dirty flag and Main_IsValid. Example: typing a
        ''' number that matches one voucher leaves IsDirty True and fills all four detail fields, so
        ''' Save is Enabled. If the search then matches nothing, the fields are cleared,
        ''' Main_IsValid returns False, and Save is Disabled.
        ''' </summary>
        Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            ' Static, so the last dirty value seen is kept between calls on this instance.
            Static isDirtyCurrent As Boolean
            Dim saveModalPermission As Security.PermissionType
            Dim cancelModalPermission As Security.PermissionType
            Dim isValidLocal As Boolean = True

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If Not Main_IsValid() Then
                    'if no errors then there will not be a message box to 
                    ' click ok on which will cause a security check 
                    isValidLocal = False
                End If

                If isDirty <> isDirtyCurrent Then
                    isDirtyCurrent = isDirty

                    'NO cannot do .ControlPermission.ResetState()
                    'as it blanks defaults and then the Initialise values do not get applied
                    If isDirty Then
                        saveModalPermission = Security.PermissionType.HideSelect
                        cancelModalPermission = Security.PermissionType.Disabled
                    Else
                        saveModalPermission = Security.PermissionType.Enabled
                        cancelModalPermission = Security.PermissionType.Enabled
                    End If

                End If

                If (isDirty AndAlso isValidLocal) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' A clean screen gets its default caption back; a dirty one shows Cancel with C as
                ' the access key.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is never disabled here; only its caption follows the dirty flag.
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            End With
        End Sub


        ''' <summary>
        ''' True only when all four detail fields filled by a single-row search hold values. The
        ''' WooCommerce number and the search text are not checked.
        ''' </summary>
        Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .ClientNameTextBox.Value Is Nothing Then Return False
                If .ValueRemainingTextBox.Value Is Nothing Then Return False
                If .VoucherNoTextTextBox.Value Is Nothing Then Return False
                If .VoucherValueTextBox.Value Is Nothing Then Return False

                Return True
            End With
        End Function

        ''' <summary>
        ''' Exactly one flag is True: Add when no voucher is selected, and Edit when one is.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(.VoucherNo Is Nothing, .VoucherNo IsNot Nothing)
            End With
        End Function

        ''' <summary>
        ''' Configuration.Refresh calls this after Main_RefreshControlPermissions, so it runs on
        ''' every refresh.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState() 'resets explicit perms back to group
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch eDataError As ScreenDataException
                _cfg.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub


#End Region

#Region " Buttons "

        ''' <summary>
        ''' Acts as Select. It is reached by a click, by Enter through the form's AcceptButton, and
        ''' by Alt+S.
        ''' </summary>
        Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim isValid As Boolean = True
            Dim isApiLive As Boolean = True
            Dim isApiSaveOK As Boolean = False
            '---------------------------------------------------------------------------
            With _cfg.Fields
                ' The permission is checked again here because this handler can be reached without
                ' passing through the Alt+S check.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then Exit Sub
                isValid = True
                isApiSaveOK = True
                If isValid And isApiLive Then
                    ' With the constructor defaults (IsCloseOnSave True, IsResetOnSave False),
                    ' only this branch runs. Setting DialogResult on the modal dialog closes it
                    ' with OK.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False 'force a Display() call 

                        _cfg.SpawnParameters.VoucherNo = .VoucherNo
                        _cfg.Refresh()
                    End If
                End If

                ' Reset-on-save reinitialises without storing the voucher. If close-on-save is
                ' also set, this refresh still runs after DialogResult has been set.
                If isValid And isApiLive AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False 'force a Display() call 
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Escape also triggers this handler, because ShowScreen makes this button the form's
        ''' CancelButton, and so does Alt+C.
        ''' </summary>
        Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields
                '---------------------------------------------------------------------------
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                '---------------------------------------------------------------------------
            End With
        End Sub

#End Region

    End Class

End Namespace
