' Drives the editor screen for one supplier contact log record: keyboard shortcuts, supplier name
' lookup, the dirty flag, button permissions, default values and the save, cancel and delete flow.
' All state is reached through the shared Configuration held in _cfg, which supplies the Fields,
' the DataBinder, the dialog form and the abort flag. Edit handlers set DataBinder.IsDirty and
' then call Main_RefreshControlPermissions, which uses Main_IsValid, the dirty flag and
' ContactLogID to enable or disable Save, Cancel and Delete. MainSaveButton_Click and the Alt
' shortcuts act only when that refresh has left the button at ReadWrite. Most handlers send errors
' to SetAbortAndClose and then show MainForm.ScreenCriticalError once the abort flag is set.
Imports CloudStreet.WinForms.Security

Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Holds no field values of its own; every control is read and written through _cfg.Fields, so
    ''' it must be built with a Configuration whose Fields and DataBinder already exist.
    ''' </summary>
    Public Class BusinessLogic

#Region " PRIVATE VARIABLES: BusinessLogic "

        ''' <summary>
        ''' Set once in the constructor and never replaced; this one Configuration supplies fields,
        ''' data binder, dialog form, spawn parameters and the abort flag to every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stays Nothing until RefreshState runs; after that it holds the State built by GetState
        ''' at that call.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Keeps the dirty flag seen at the last Main_RefreshControlPermissions call; the button
        ''' permissions are worked out from the live flag, not from this copy.
        ''' </summary>
        Private _lastIsDirty As Boolean

#End Region

#Region " CONSTRUCTOR "

        ''' <summary>
        ''' Only stores the configuration; _currentState is not built here, so CurrentState returns
        ''' Nothing until RefreshState is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " PUBLIC PROPERTIES : BusinessLogic "

        ''' <summary>
        ''' Shows the State from the latest RefreshState call; it does not follow later changes to
        ''' ContactLogID until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " KEY HANDLING "

        ''' <summary>
        ''' Each recognised key runs its action and exits at once, so later checks never see it. F7
        ''' and F8 move focus from the active control, passing False and True respectively. F12 and
        ''' F11 only highlight Save or Cancel, while Alt+S and Alt+C also run the click handler.
        ''' </summary>
        Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            ' Same reference as _cfg; the Alt branches use this local and the others use the
            ' field, with no difference in effect.
            Dim cfg = _cfg

            Try

                ' General key handling: DO NOT DELETE
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                End If
                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                End If
                ' === Save Button ===
                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S does nothing while Save is not ReadWrite, for example when the record
                    ' is unchanged or a required field is empty. MainSaveButton_Click checks the
                    ' same permission again.
                    If cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                        cfg.Fields.MainSaveButton.Select()
                        ' Called with Nothing for sender and e; MainSaveButton_Click does not read
                        ' either argument.
                        cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
                ' === Cancel Button ===
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                        cfg.Fields.MainCancelButton.Select()
                        ' CancelButton_Click sets the dialog result to Cancel at once, with no
                        ' prompt about unsaved changes.
                        cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                ' End of general key handling section

            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and these are passed straight into the abort record.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is recorded with error type 19 and the exception object
                ' itself, with no message text.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on success as well, so an abort flag raised inside any call in the Try
                ' block still brings up the critical error screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End Sub

#End Region


#Region " PUBLIC METHODS "

#Region "  _TextChanged"

        ''' <summary>
        ''' Unlike the other change handlers, this one neither sets the dirty flag nor refreshes
        ''' button permissions; it only keeps the displayed supplier name in line with the ID.
        ''' </summary>
        Public Sub SupplierID_TextChanged(sender As Object, e As EventArgs)

            Try

                ' *****************************************************************
                ' Auto populate the supplier name
                ' *****************************************************************
                Dim _fld = _cfg.Fields
                ' With no ID the name is cleared, so a name from an earlier supplier is never left
                ' on screen.
                If _fld.SupplierID.HasValue Then

                    ' Reads the SUPPLIERNAME column as a string from the supplier record fetched
                    ' by the current ID.
                    _fld.SupplierNameTextBox.Value =
                    Common.Helpers.RENNONOR.DataLayer.Supplier.Get(_fld.SupplierID) _
                                               .GetSingleValue(Of String)(Common.DAL.Silos.Supplier.Fields.SUPPLIERNAME, True)
                Else
                    _fld.SupplierNameTextBox.Value = Nothing
                End If

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#Region " SelectedValueChanged"


        ''' <summary>
        ''' Each change handler in this region follows the same two steps. For example, a user
        ''' changes the ActionBy combo while Notes is empty: IsDirty becomes True, Main_IsValid
        ''' returns False, Save is Disabled and Cancel reads "&amp;Cancel".
        ''' </summary>
        Public Sub ActionByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                ' Must be set before the refresh, because Main_RefreshControlPermissions reads
                ' IsDirty to decide Save and Cancel.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Only marks the record dirty; the ActionBy and priority defaults are applied later in
        ''' ActionDateDatePicker_Validated, when the user leaves the control.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub ActionPriorityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub AddedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub AddedDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub CompletedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' As with the action date, CompletedBy is filled in by the Validated handler below, not
        ''' here.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub ContactNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub SubjectTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region

#Region "_Validated"


        ''' <summary>
        ''' Runs the defaults only if the picker text changed since the last reset. ResetPrevText
        ''' then clears that mark, so leaving the control again without an edit does not run them
        ''' again.
        ''' </summary>
        Public Sub ActionDateDatePicker_Validated(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                If _fld.ActionDateDatePicker.HasTextChanged Then
                    _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()
                    _fld.ActionDateDatePicker.ResetPrevText()
                End If

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern as the action date: CompletedBy is filled once per real edit, and the text
        ''' mark is cleared afterwards.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_Validated(sender As Object, e As EventArgs)
            Try
                Dim _fld = _cfg.Fields

                If _fld.CompletedDateTimeDateTimePicker.HasTextChanged Then
                    _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()
                    _fld.CompletedDateTimeDateTimePicker.ResetPrevText()
                End If

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region

#Region "RefreshControlPermissions"


        ''' <summary>
        ''' Sets modal permissions for Save, Cancel and Delete from three inputs: the dirty flag,
        ''' Main_IsValid and whether ContactLogID has a value. The result lasts until the next edit
        ''' calls this method again.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType,
                                                  Optional gridName As String = Nothing)

            Dim _fld = _cfg.Fields

            ' Read once, so all three buttons are judged from the same dirty value within one
            ' call.
            Dim _isDirty = _cfg.DataBinder.IsDirty
            ' Starts True and only Main_IsValid can turn it False. Save becomes ReadWrite only
            ' when the record is both dirty and valid, so dirty with an empty Subject gives
            ' Disabled.
            Dim _isValid = True

            ' Set _isValid as True if the data is valid for saving
            If Not Main_IsValid() Then _isValid = False

            ' If the field does not match the last value, then the last value is out of date. Update reference
            If _isDirty = _lastIsDirty Then

                ' Nothing more to do if these are the same

            Else

                ' Update the lastIsDirty value
                _lastIsDirty = _isDirty

            End If

            ' --- SAVE ---

            ' Save button select/enable
            If _isDirty AndAlso _isValid Then _fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite Else _fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

            ' --- CANCEL ---

            If _isDirty = False Then _fld.MainCancelButton.ResetCaption() Else _fld.MainCancelButton.Caption = "&Cancel"
            ' Cancel stays enabled in every state so the user can always leave. Its caption
            ' becomes "&Cancel" only while there are unsaved changes, and otherwise ResetCaption
            ' restores the default caption.
            _fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

            ' --- DELETE ---

            If _fld.ContactLogID.HasValue Then _fld.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite Else _fld.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

        End Sub


#End Region

#End Region

#Region " VALIDATION "

        ''' <summary>
        ''' Returns False at the first missing required value: AddedBy selection, added date and
        ''' time, Notes, then Subject. Action and completion fields are optional and do not affect
        ''' the result.
        ''' </summary>
        Function Main_IsValid() As Boolean
            Dim _fld = _cfg.Fields

            If Not _fld.AddedByUIDComboBox.SelectedValue.HasValue Then Return False
            If Not _fld.AddedDateTimeDateTimePicker.Value.HasValue Then Return False
            If _fld.NotesTextBox.Value Is Nothing Then Return False
            If _fld.SubjectTextBox.Value Is Nothing Then Return False

            Return True
        End Function

#End Region

#Region " CONTROL PERMISSIONS & UI STATE "

        ''' <summary>
        ''' The two flags come from the same test, so exactly one is True: the first for a record
        ''' with no ContactLogID yet, the second for an existing one.
        ''' </summary>
        Protected Function GetState() As State

            Dim _fld = _cfg.Fields

            Return New State(Not _fld.ContactLogID.HasValue,
                                  _fld.ContactLogID.HasValue)

        End Function

        ''' <summary>
        ''' Resets the Save and Delete permissions before applying them, so a permission left over
        ''' from the previous state cannot remain. Cancel is left untouched here.
        ''' </summary>
        Public Sub RefreshState()

            Try

                Dim _fld = _cfg.Fields

                ' Update current state
                _currentState = GetState()

                ' Reset all permissions
                _fld.MainSaveButton.ControlPermissions.ResetState()

                ' Both buttons are reset before either is applied, so the apply steps start from a
                ' clean state.
                _fld.MainDeleteButton.ControlPermissions.ResetState()

                ' Save button
                _fld.MainSaveButton.ControlPermissions.ApplyPermissionType()

                ' Delete button
                _fld.MainDeleteButton.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#Region " SAVE / CANCEL / DELETE "

        ''' <summary>
        ''' Stops early if Save is not ReadWrite or if Main_PreSave returns False, and nothing is
        ''' saved in either case. postSaveOk never changes from True, so the result turns on saveOk
        ''' alone. A failed save leaves the form open with its data as it was.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim saveOk As Boolean = True
            Dim postSaveOk As Boolean = True
            Dim refreshIfSaveOrPostSaveOk As Boolean = False

            With _cfg.Fields

                ' Needed because this handler is also reached through Alt+S, not only through an
                ' enabled button.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadWrite Then Exit Sub

                ' Pre Save
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Save
                saveOk = _cfg.DataBinder.Main_Save()
                If saveOk Then refreshIfSaveOrPostSaveOk = True

                ' Complete button click (if save & post save OK)
                If saveOk And postSaveOk Then

                    ' Close-on-save comes first. If IsResetOnSave is also set, the reset block
                    ' below still runs after the dialog result has been set to OK.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then

                        ' Clearing IsInitialised before Refresh makes the screen treat the refresh
                        ' as a fresh start.
                        _cfg.IsInitialised = False
                        ' Copies the current ContactLogID into the spawn parameters, so the
                        ' refresh reopens the record that was just saved.
                        _cfg.SpawnParameters.ContactLogID = .ContactLogID

                        _cfg.Refresh()
                    End If

                End If

                ' The reset path does not set SpawnParameters.ContactLogID, so the spawn
                ' parameters keep whatever value they already held.
                If saveOk And postSaveOk AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Closes the dialog with Cancel right away; it does not check the dirty flag or the Cancel
        ''' button's permission.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel

            End With

        End Sub

        ''' <summary>
        ''' Only a Yes answer goes on to the delete. A successful delete closes the dialog with OK,
        ''' and a failed one leaves the form open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Confirm delete
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

                ' Delete
                Dim deleteOK As Boolean = False
                ' The data binder does the delete and reports whether it succeeded.
                deleteOK = _cfg.DataBinder.Delete()

                If deleteOK Then
                    ' Close if OK
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If

            End With

        End Sub

#End Region

#Region " PUBLIC METHODS : BusinessLogic "

#Region " _ValueChanged_Action "

        ''' <summary>
        ''' Each default is filled only when the combo is empty, so a user's existing choice is
        ''' kept. ActionBy defaults to the current user and the priority to the fixed value 3.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged_Action()
            Dim _fld = _cfg.Fields

            ' set default ActionByUID to userID
            If _fld.ActionByUIDComboBox.SelectedValue Is Nothing Then _fld.ActionByUIDComboBox.SelectedValue = CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID

            ' set default action priority
            If _fld.ActionPriorityIDComboBox.SelectedValue Is Nothing Then _fld.ActionPriorityIDComboBox.SelectedValue = 3

        End Sub


        ''' <summary>
        ''' Fills CompletedBy with the current user only when it is empty, so a completer chosen
        ''' earlier is not overwritten.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_ValueChanged_Action()
            Dim _fld = _cfg.Fields

            ' Default CompletedByUID on change completeddatetime if null.  Some entry exists, so assume creator changing date deliberately
            If _fld.CompletedByUIDComboBox.SelectedValue Is Nothing Then _fld.CompletedByUIDComboBox.SelectedValue = CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID
        End Sub

#End Region

#Region " OTHER "

        ''' <summary>
        ''' Goes through cfg.BusinessLogic rather than calling the method directly, passing on the
        ''' original sender and event arguments.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)
            End With
        End Sub

        ''' <summary>
        ''' Always overwrites the completed date and time with RENNONOR.SysDateTime, even when one
        ''' is already set. CompletedBy is filled with the current user only if it is still empty.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Action(sender As Object, e As EventArgs)
            Dim _fld = _cfg.Fields

            _fld.CompletedDateTimeDateTimePicker.Value = Common.Helpers.RENNONOR.SysDateTime
            If _fld.CompletedByUIDComboBox.SelectedValue Is Nothing Then _fld.CompletedByUIDComboBox.SelectedValue = CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID
        End Sub

#End Region

#End Region


    End Class


End Namespace
