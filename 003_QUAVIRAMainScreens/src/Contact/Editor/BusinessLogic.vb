' Runs a contact editor dialog: keyboard shortcuts, field change events, button clicks and button
' permission refreshes, all reached through the Configuration given to the constructor. Most edit
' handlers set the data binder's dirty flag and then call Main_RefreshControlPermissions, which
' combines that flag with Main_IsValid to decide whether Save is editable, relabels Cancel and
' enables Delete only when a ContactID exists. Saving, whether by click or Alt+S, goes ahead only
' while the save button's current permission is Edit, then runs pre-save and save before closing
' the dialog or reinitialising and refreshing the screen. The key, change and state handlers send
' ScreenDataException and other exceptions to SetAbortAndClose, then call
' MainForm.ScreenCriticalError if the abort flag is set.
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Contact.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen configuration set once by the constructor; every field, the data binder, the
    ''' dialog form and the abort state are reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Dirty flag seen by the previous Main_RefreshControlPermissions call, updated there only when
    ''' the current flag differs from it.
    ''' </summary>
    Private _lastIsDirtyStatus As Boolean

    ''' <summary>
    ''' Holds the State last built by RefreshState; it stays Nothing until RefreshState has run
    ''' once.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property


    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus on from the active control, passing False and True respectively; F12
    ''' and F11 highlight Save and Cancel; Alt+S and Alt+C act like clicks on those buttons.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                ' The branches are exclusive and the function keys are tested first, so Alt+F7
                ' goes to the F7 branch, because KeyCode is F7 whatever the modifiers.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType =
                        CloudStreet.WinForms.Security.PermissionType.Edit) Then

                        ' Focus moves to the button first, as it would with a mouse click, and
                        ' then the click handler is called with no sender or event args.
                        .Fields.MainSaveButton.Select()
                        ' MainSaveButton_Click checks the Edit permission again itself, so the
                        ' check above only avoids moving focus when saving is not allowed.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType =
                        CloudStreet.WinForms.Security.PermissionType.Edit) Then

                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If


            End With
        Catch scrEx As ScreenDataException
            ' A ScreenDataException has its error type, parameter text and user message passed on
            ' separately, while any other exception is handed over whole.
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            ' Finally also runs when nothing was thrown, so an abort already flagged on the
            ' configuration still leads to the critical-error path.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


#Region "ControlPermissions"


#Region "ValueChanged events"
    ''' <summary>
    ''' Fills the client name and the three contact-role boxes from the client's data. Each block
    ''' checks ClientID.HasValue on its own, and with no client the name is cleared and all three
    ''' boxes are unchecked. This handler does not set the dirty flag itself.
    ''' </summary>
    Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                If .ClientID.HasValue Then
                    .ClientName = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.Get(.ClientID) _
                        .GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                Else
                    .ClientName = Nothing
                End If


                If .ClientID.HasValue Then
                    ' The invoice, key and statement boxes all receive the same HASNOCONTACT
                    ' value, each from a separate Client_SimpleList.Get call, so they are checked
                    ' exactly when that flag is true for the client.
                    .IsInvoiceContactCheckBox.IsChecked =
                        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False) _
                            .GetSingleValue(Of Boolean)(Client_SimpleList.Fields.HASNOCONTACT, True)
                Else
                    .IsInvoiceContactCheckBox.IsChecked = False
                End If


                If .ClientID.HasValue Then
                    .IsKeyContactCheckBox.IsChecked =
                        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False) _
                            .GetSingleValue(Of Boolean)(Client_SimpleList.Fields.HASNOCONTACT, True)
                Else
                    .IsKeyContactCheckBox.IsChecked = False
                End If


                If .ClientID.HasValue Then
                    .IsStatementContactCheckBox.IsChecked =
                        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False) _
                            .GetSingleValue(Of Boolean)(Client_SimpleList.Fields.HASNOCONTACT, True)
                Else
                    .IsStatementContactCheckBox.IsChecked = False
                End If


            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub EmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' The flag is set whatever the new text is, so typing a change and then undoing it
                ' still leaves the screen dirty and Save available.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub HomePhoneTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern as the text handlers, raised on the checkbox toggle instead of a
    ''' text change.
    ''' </summary>
    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub MobilePhoneTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub OfficePhoneTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub PositionTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' A change in the selected title marks the screen dirty, just as a text edit does.
    ''' </summary>
    Public Sub TitleIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub IsInvoiceContactCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub IsKeyContactCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub IsStatementContactCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
            End With
        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Sets the modal permission type of Save, Cancel and Delete from the dirty flag, Main_IsValid
    ''' and ContactID. It has no exception handling of its own, so errors go to the calling
    ''' handler's catch blocks.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions( _
            ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, _
            Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim changedPT As CloudStreet.WinForms.Security.PermissionType
            Dim unchangedPT As CloudStreet.WinForms.Security.PermissionType


            Dim dirtyStatus As Boolean = _cfg.DataBinder.IsDirty
            Dim controlPermissionsIsValid As Boolean = True

            'Validate form modal permissions
            If Not Main_IsValid() Then
                controlPermissionsIsValid = False
            End If

            ' The permission types chosen in this block depend only on whether the dirty flag
            ' changed since the last call.
            If dirtyStatus <> _lastIsDirtyStatus Then
                _lastIsDirtyStatus = dirtyStatus

                If dirtyStatus Then
                    changedPT = CloudStreet.WinForms.Security.PermissionType.Hide
                    unchangedPT = CloudStreet.WinForms.Security.PermissionType.View
                Else
                    changedPT = CloudStreet.WinForms.Security.PermissionType.Edit
                    unchangedPT = CloudStreet.WinForms.Security.PermissionType.Edit
                End If
            End If


            ' Save is editable only when both conditions hold. For example, dirty with a last name
            ' gives Edit, dirty with LastNameTextBox.Value Nothing gives View, and a clean screen
            ' gives View.
            If dirtyStatus And controlPermissionsIsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            End If


            'Cancel button
            If Not dirtyStatus Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the mnemonic, matching the Alt+C shortcut in KeyDown; on a
                ' clean screen the caption goes back to its default.
                .MainCancelButton.Caption = "&Cancel"
            End If

            ' Cancel is always editable, so the dialog can be left even while the data is invalid
            ' or unsaved.
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit

            ' Delete is editable only for a record that already has a ContactID; a new, unsaved
            ' contact gets View.
            If .ContactID.HasValue() Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            End If


        End With

    End Sub

#End Region


#Region "Validity"
    ''' <summary>
    ''' The only rule is that LastNameTextBox.Value is not Nothing; every other field is accepted as
    ''' it is.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .LastNameTextBox.Value Is Nothing Then
                Return False
            End If

            Return True

        End With

    End Function


#End Region

#Region "State Management"

    ''' <summary>
    ''' Written only by RefreshState and read through CurrentState.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' The two State flags are always opposite. With no ContactID the result is (True, False), and
    ''' with a ContactID it is (False, True).
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Dim hasContactID As Boolean = (.ContactID.HasValue)

            Return New State(
                (Not hasContactID),
                (hasContactID)
            )
        End With



    End Function


    ''' <summary>
    ''' Rebuilds the current state, then resets both the Save and Delete permissions before either
    ''' one is applied again.
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields

                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()


                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()


            End With

        Catch scrEx As ScreenDataException
            _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub
#End Region


#Region "Clicks"

    ''' <summary>
    ''' Saving depends entirely on the data binder. The Edit check turns away calls made while Save
    ''' is disabled, including calls from Alt+S. If Main_PreSave returns False, nothing is saved and
    ''' nothing else happens. There is no exception handling here, so errors reach the caller.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim checkedSave As Boolean = True
        Dim success As Boolean = True
        Dim atLeastOneSuccess As Boolean = False

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Edit Then Exit Sub

            'saves based entirely on the databinder
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            success = _cfg.DataBinder.Main_Save()
            If success Then atLeastOneSuccess = True

            'to save, data needs to be valid and all the rulesgridbinders
            If success And checkedSave Then
                If _cfg.IsCloseOnSave Then
                    ' In Windows Forms, assigning DialogResult closes a form that was shown with
                    ' ShowDialog.
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        ' When the dialog stays open and is not being reset, the current ContactID
                        ' goes into the spawn parameters before Refresh, so the screen reloads
                        ' this contact.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.ContactID = .ContactID
                        _cfg.Refresh()
                    End If
                End If
            End If

            ' This path ignores IsCloseOnSave, so with both flags set the DialogResult is OK and
            ' the screen is also refreshed without a ContactID being passed on.
            If success And checkedSave AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With


    End Sub


    ''' <summary>
    ''' Sets Cancel with no dirty check or confirmation, so unsaved edits are dropped without
    ''' saving.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    End Sub


    ''' <summary>
    ''' Deletes only after the user answers Yes. On No, or when Delete returns False, the dialog
    ''' stays open with its result unchanged, and only a successful delete sets OK.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim result As DialogResult
            result = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

            If result = Windows.Forms.DialogResult.Yes Then

                Dim success As Boolean = False

                success = _cfg.DataBinder.Delete()

                If success Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

            End If

        End With


    End Sub

#End Region

End Class
End Namespace
