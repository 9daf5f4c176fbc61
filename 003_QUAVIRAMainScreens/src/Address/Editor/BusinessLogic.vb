' Runs the address editor screen: it reacts to field edits, keyboard shortcuts and the Save,
' Cancel, Delete and postcode-map buttons, and keeps button and checkbox permissions in step with
' the data. Each edit handler sets the data binder's dirty flag and then calls
' Main_RefreshControlPermissions, which uses that flag and Main_IsValid to enable Save, relabel
' Cancel and enable Delete. Postcode edits also call RefreshState, which takes a State snapshot
' from GetState and hides the postcode-map button and the main-address checkboxes when their data
' is missing. All state lives in the shared Configuration passed to the constructor. The handlers
' report failures through its abort flag, and ScreenCriticalError is then called.
Imports WinForms = CloudStreet.WinForms
Imports Security = CloudStreet.WinForms.Security

Namespace Address.Editor

    ''' <summary>
    ''' Holds no screen data of its own: fields, data binder, dialog form and spawn parameters are
    ''' all reached through the Configuration. The only local state is the cached State snapshot and
    ''' a static dirty flag in Main_RefreshControlPermissions.
    ''' </summary>
    Public Class BusinessLogic

#Region "Constructor"

        ''' <summary>
        ''' The configuration must already expose Fields and DataBinder before any handler runs,
        ''' because every handler reads them without a null check.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region ' Constructor

#Region "Fields"

        ''' <summary>
        ''' Shared context for the screen; handlers also call back into other logic through
        ''' _cfg.BusinessLogic rather than through Me.
        ''' </summary>
        ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Last snapshot taken by RefreshState; it stays Nothing until RefreshState has run once.
        ''' </summary>
        Private _currentState As State

#End Region ' Fields

#Region "Events"

#Region "Main Tab - Extension"

        ''' <summary>
        ''' Opens the postcode URL held in Fields. Unlike the other handlers it has no Try block, so
        ''' a failure in ViewItem goes to the caller.
        ''' </summary>
        Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                MainFormHelpers.ViewItem(.PostcodeUrl)

            End With

        End Sub

#End Region ' Main Tab - Extension

        ''' <summary>
        ''' The F-key tests come before the Alt tests, so a combination such as Alt+F7 is handled as
        ''' F7.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then

                        ' F7 moves focus to the previous control and F8 to the next; the Boolean
                        ' is the forward direction of SelectNextControl.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        ' F12 and F11 only highlight Save and Cancel. They do not run them; Alt+S
                        ' and Alt+C do.
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' `=` binds tighter than `And` here, so this reads as Alt held and key S.
                        ' The save only runs when the button's current permission is Use, which
                        ' matches the first guard in MainSaveButton_Click.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Use Then

                            ' Selecting the button first moves focus off the control being edited
                            ' before the save runs.
                            .Fields.MainSaveButton.Select()
                            ' The save handler has no Try block of its own, so its exceptions are
                            ' caught by the Catch clauses below.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Use Then

                            .Fields.MainCancelButton.Select()
                            ' Cancel is reached only when its permission is Use;
                            ' Main_RefreshControlPermissions always sets its modal permission to
                            ' Use.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If

                    End If

                End With

            Catch eScreenData As Common.Structures.ScreenDataException

                ' A ScreenDataException carries its own error type, message, parameter text and
                ' user message. The error type is cast to the WinForms UserErrorType enum, so the
                ' two sets of values must line up.
                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                ' Any other exception is reported as a ProgramError with the exception itself
                ' attached.
                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                ' This test runs in Finally, so ScreenCriticalError fires whenever the abort flag
                ' is set, including when it was set before this handler started.
                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Pattern shared by the edit handlers below: mark the screen dirty, then recompute Save,
        ''' Cancel and Delete permissions.
        ''' </summary>
        Public Sub Address1TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' The flag must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads IsDirty to decide whether Save can be
                    ' enabled.
                    _cfg.DataBinder.IsDirty = True

                    ' The arguments are Nothing; the refresh does not use them.
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as Address1.
        ''' </summary>
        Public Sub Address2TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as Address1.
        ''' </summary>
        Public Sub Address3TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as Address1.
        ''' </summary>
        Public Sub CountryTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as Address1.
        ''' </summary>
        Public Sub CountyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Toggling the checkbox counts as an edit just like typing in a text box. The checkbox is
        ''' only usable when a client ID exists, as set in RefreshState.
        ''' </summary>
        Public Sub IsMainDeliveryAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same as the delivery checkbox, for the invoice flag.
        ''' </summary>
        Public Sub IsMainInvoiceAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' The only edit handler that also recomputes State, because the postcode decides whether
        ''' the map button is offered.
        ''' </summary>
        Public Sub PostcodeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                    ' Runs after the permission refresh, so ApplyPermissionType on the map, Save
                    ' and Delete buttons sees the modal permissions that were just set.
                    RefreshState()

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as Address1.
        ''' </summary>
        Public Sub TownTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With
            Catch eScreenData As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(eScreenData.ErrorType,
                     WinForms.Constants.UserErrorType), eScreenData.Message, Nothing,
                     eScreenData.ParameterText, eScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                    MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

#End Region ' Events

#Region "Methods"

        ''' <summary>
        ''' Recomputes the modal permissions of Save, Cancel, Delete and the postcode-map button
        ''' from the dirty flag, Main_IsValid and AddressID.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType,
                                                  Optional ByVal gridName As String = Nothing)

            ' A Static local in an instance method keeps its value between calls on the same
            ' instance. It starts False, so a first call with a clean binder skips the map-button
            ' update.
            Static lastIsDirty As Boolean
            Dim isDirty, isValid As Boolean
            Dim savePermissionTypeIfDirty,
                 cancelPermissionTypeIfDirty As Security.PermissionType

            With _cfg.Fields

                isDirty = _cfg.DataBinder.IsDirty
                isValid = True
                If Not Main_IsValid() Then isValid = False

                ' The map button's modal permission changes only when the dirty flag flips.
                ' Example: the first keystroke turns False into True and sets the map button to
                ' NotSet; later keystrokes leave it alone.
                If isDirty <> lastIsDirty Then

                    lastIsDirty = isDirty

                    If isDirty Then

                        savePermissionTypeIfDirty = Security.PermissionType.Edit
                        cancelPermissionTypeIfDirty = Security.PermissionType.NotSet

                    Else

                        savePermissionTypeIfDirty = Security.PermissionType.Use
                        cancelPermissionTypeIfDirty = Security.PermissionType.Use

                    End If

                    .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = cancelPermissionTypeIfDirty

                End If

                ' Save is usable only when there are unsaved changes and the required fields are
                ' filled; otherwise it is Disabled, which the Alt+S handler and the save guard
                ' both check.
                If isDirty AndAlso isValid Then

                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Use

                Else

                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled

                End If

                If isDirty Then

                    ' The ampersand makes C the access key, matching the Alt+C shortcut.
                    .MainCancelButton.Caption = "&Cancel"

                Else

                    .MainCancelButton.ResetCaption()

                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Use

                ' Delete is offered only for a record that has an ID. A new, unsaved address gets
                ' NotSet.
                If .AddressID IsNot Nothing Then

                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Use

                Else

                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotSet

                End If

            End With

        End Sub

        ''' <summary>
        ''' Checks only that Address1, Postcode and Town are not Nothing; it does not look at their
        ''' content.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If .Address1TextBox.Value Is Nothing Then Return False
                If .PostcodeTextBox.Value Is Nothing Then Return False
                If .TownTextBox.Value Is Nothing Then Return False

            End With

            Return True

        End Function

        ''' <summary>
        ''' Builds the snapshot from AddressID, ClientID and the postcode value. The argument order
        ''' must match State's constructor: new record, existing record, no client, no postcode.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(.AddressID Is Nothing,
                                .AddressID IsNot Nothing,
                                .ClientID Is Nothing,
                                .PostcodeTextBox.Value Is Nothing)

            End With

        End Function

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Clears the state permissions, sets NotSet where the snapshot requires it, then applies.
        ''' Resetting first keeps an old NotSet from sticking once a client or postcode exists.
        ''' </summary>
        Public Sub RefreshState()

            Try

                Dim flds As Fields = _cfg.Fields

                ' The snapshot is stored before use so that CurrentState reflects the permissions
                ' applied below.
                _currentState = GetState()

                flds.MainSaveButton.ControlPermissions.ResetState()
                flds.MainDeleteButton.ControlPermissions.ResetState()
                flds.IsMainDeliveryAddressCheckBox.ControlPermissions.ResetState()
                flds.IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ResetState()
                flds.IsMainInvoiceAddressCheckBox.ControlPermissions.ResetState()
                flds.IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ResetState()
                flds.Main_ExtPostcodeMapButton.ControlPermissions.ResetState()

                ' Without a client ID, both main-address checkboxes and their labels are hidden
                ' from the state layer.
                If _currentState.HasNoClientID Then flds.IsMainDeliveryAddressCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotSet
                If _currentState.HasNoClientID Then flds.IsMainDeliveryAddressCheckBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.NotSet
                If _currentState.HasNoClientID Then flds.IsMainInvoiceAddressCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotSet
                If _currentState.HasNoClientID Then flds.IsMainInvoiceAddressCheckBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.NotSet
                ' Without a postcode there is nothing to map, so the map button is set to NotSet.
                If _currentState.HasNoPostcode Then flds.Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotSet
                flds.IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
                flds.IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
                flds.IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
                flds.IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
                flds.Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
                ' Save and Delete are reset and reapplied here but get no state permission, so
                ' only their modal permissions from Main_RefreshControlPermissions decide them.
                flds.MainSaveButton.ControlPermissions.ApplyPermissionType()
                flds.MainDeleteButton.ControlPermissions.ApplyPermissionType()

            Catch ScreenDataException As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(CType(ScreenDataException.ErrorType, WinForms.Constants.UserErrorType), ScreenDataException.Message, Nothing, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(WinForms.Constants.UserErrorType.ProgramError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then _
                             MainForm.ScreenCriticalError(_cfg, Nothing)

            End Try

        End Sub

#End Region ' Methods

#Region "Button Events"

        ''' <summary>
        ''' Main Save button.
        ''' </summary>
        ''' <param name="sender">Control triggering the event.</param>
        ''' <param name="e">Provides data for the event.</param>
        ''' <remarks>
        ''' Create a new database record representing the Address entry
        ''' or update an existing record.  The record to be saved is bound to
        ''' the screen in this mode.  Once saved, bindings of the Address and
        ''' Fields classes are updated with the current ID (valid when in existing
        ''' record mode).  The screen paramters are also updated so that in the 
        ''' event of a spawn form, we know afterward
        ''' that a record now exists for the Address information references by
        ''' this form. 
        ''' In dialog mode, no changes are needed as the business logic
        ''' will return with a DialogResult of DialogResult.OK indicating to the 
        ''' owner that a new record has been saved and lists should be updated
        ''' accordingly.   
        ''' </remarks>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            ' formSaveOK is never changed from True in this method, so the outcome depends on
            ' saveOK alone.
            Dim saveOK, formSaveOK, recordHasBeenSaved As Boolean

            With _cfg.Fields


                saveOK = True
                formSaveOK = True
                recordHasBeenSaved = Nothing

                ' This repeats the keyboard guard so that a direct call cannot save while the
                ' button is not usable.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Use Then Return
                ' A False from PreSave stops the save silently; any message is left to the data
                ' binder.
                If Not _cfg.DataBinder.Main_PreSave() Then Return

                ' Save the information on the current tab/screen.  If no record
                ' exists on any of the tabs, a record is added.
                saveOK = _cfg.DataBinder.Main_Save()

                If saveOK Then recordHasBeenSaved = True

                If saveOK And formSaveOK Then

                    ' The three modes depend on two flags. Close-on-save ends the dialog with OK.
                    ' With neither flag set, the saved AddressID is copied into the spawn
                    ' parameters and the screen is rebuilt. Reset-on-save is handled in the next
                    ' block.
                    If _cfg.IsCloseOnSave Then ' In Dialog mode, fire the ok on dialog result which will fire updates
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then ' OTHERWISE - running in spawn form mode - update the spawn params, refresh this screen.
                        ' Clearing IsInitialised before Refresh makes the refresh rebuild the
                        ' screen, this time for the now-existing record.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.AddressID = .AddressID
                        _cfg.Refresh()
                    End If

                End If

                If saveOK = True And formSaveOK = True Then

                    ' When reset-on-save is set, the screen is rebuilt without copying AddressID
                    ' into the spawn parameters. If close-on-save is also set, the refresh runs
                    ' after DialogResult has already been set.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Main Cancel button.
        ''' </summary>
        ''' <param name="sender">Control triggering the event.</param>
        ''' <param name="e">Provides data for the event.</param>
        ''' <remarks>
        ''' Setting the DialogResult to Cancel will close
        ''' the dialog form gracefully.  
        ''' </remarks>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Closes with Cancel without checking IsDirty, so unsaved edits are discarded
                ' without a prompt.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The call goes through _cfg.BusinessLogic, and the dialog returns OK whenever
                ' Delete_Action returns True.
                If _cfg.BusinessLogic.Delete_Action Then _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub

        ''' <summary>
        ''' Only clears AddressID in the bound fields and always returns True; the caller treats
        ''' that as a completed delete.
        ''' </summary>
        Friend Function Delete_Action() As Boolean

            With _cfg.Fields

                .AddressID = Nothing

                Return True

            End With
        End Function

#End Region ' Button Events

    End Class
End Namespace
