' Handles the user events of a client invoice summary editor dialog: shortcut keys, the ID,
' checkbox and comm type combo changes, and the save and cancel buttons. Every method works
' through the Configuration given to the constructor, reading and writing controls via its Fields
' and setting the data binder's dirty flag. Main_RefreshControlPermissions then switches the save
' and cancel buttons from that flag. RefreshState builds a State snapshot from the fields and
' applies state-level permissions. The key, text, toggle and selection handlers and RefreshState
' send failures to SetAbortAndClose, and in Finally pass the configuration to
' MainForm.ScreenCriticalError when an abort has been flagged.
Namespace ClientInvoiceSummary_Process.Editor
    Public Class BusinessLogic

#Region "Fields and Properties"

        ''' <summary>
        ''' Shared screen configuration from the constructor; it holds the fields, data binder,
        ''' dialog form, spawn parameters and abort flags that every method here reads or changes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced only by RefreshState, so it reflects the field values at the last refresh, not
        ''' later edits.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "User Events"

        ''' <summary>
        ''' F7 and F8 both move focus from the active control through SelectNextControl and differ
        ''' only in the Boolean passed. F12 and F11 only highlight the save or cancel button. Alt+S
        ''' and Alt+C select the button and run its click handler, but only when that button
        ''' currently has Write permission.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If (e.KeyCode = Keys.F7) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf (e.KeyCode = Keys.F8) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' Called with Nothing for sender and args; MainSaveButton_Click checks
                            ' Write permission again itself, so this direct call stays gated.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
                            _cfg.Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException brings its own error type, parameter text and user
                ' message; any other exception is reported as ExceptionStop with the exception
                ' attached.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                ' Finally runs whether or not a catch ran, so any abort flagged on the
                ' configuration by this point leads to the critical error path.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' The combo selection is cleared first, so a comm type chosen for an earlier ID never
        ''' stays selected. With an ID, the combo gets Write dependency permission and is refilled
        ''' from the list fetched for that ID. Without one, it gets NoAccess and keeps its old
        ''' items.
        ''' </summary>
        Public Sub ClientInvoiceSummaryID_TextChanged(sender As System.Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .CommTypeIDComboBox.SelectedValue = Nothing
                    If .ClientInvoiceSummaryID.HasValue Then
                        .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
                        SCREENDATA.CommTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.Get(.ClientInvoiceSummaryID)
                        ' A failed fetch result is wrapped in a ScreenDataException, so the catch
                        ' below aborts the screen with that result's error details.
                        If Not SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM)
                        ' Events are suppressed only while Initialize fills the combo from the
                        ' fetched data, keyed by the COMMTYPEID and COMMTYPENAME fields.
                        Settings.WFSV.IsSuppressEvents = True
                        .CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.CommType_ByClientInvoiceSummary.Fields.COMMTYPEID, Common.DAL.Silos.CommType_ByClientInvoiceSummary.Fields.COMMTYPENAME)
                        Settings.WFSV.IsSuppressEvents = False
                    Else
                        .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.NoAccess
                    End If
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Any toggle marks the binder dirty and then refreshes the button permissions, which gives
        ''' Save Write access.
        ''' </summary>
        Public Sub IsMarkAsSentCheckBox_ToggleStateChanged(sender As System.Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        Public Sub IsPrintEmailIndividualInvoicesCheckBox_ToggleStateChanged(sender As System.Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        Public Sub IsPrintEmailInvoiceSummaryCheckBox_ToggleStateChanged(sender As System.Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Unchecking the summary box also unchecks the individual-invoices box.
                    ' RefreshState then runs, because the state's IsNotPrintEmailInvoiceSummary
                    ' decides whether that box gets NoAccess.
                    If Not .IsPrintEmailInvoiceSummaryCheckBox.IsChecked Then .IsPrintEmailIndividualInvoicesCheckBox.IsChecked = False
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' A new comm type selection marks the screen dirty the same way the checkboxes do.
        ''' </summary>
        Public Sub CommTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Control Permissions"

        ''' <summary>
        ''' Save gets Write modal permission only while the binder is dirty and Read otherwise.
        ''' Cancel always gets Write, with the caption "&amp;Cancel" while dirty and its reset
        ''' caption when clean.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                Static lastIsDirty As Boolean
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                Dim lastIsDirtyPermissionType, isDirtyPermissionType As Security.PermissionType
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                    If isDirty Then
                        lastIsDirtyPermissionType = Security.PermissionType.NoAccess
                        isDirtyPermissionType = Security.PermissionType.Read
                    Else
                        lastIsDirtyPermissionType = Security.PermissionType.Write
                        isDirtyPermissionType = Security.PermissionType.Write
                    End If
                End If


                If isDirty AndAlso True Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Read
                End If

                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand makes C the mnemonic, the same Alt+C that KeyDown handles.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write

            End With
        End Sub

#End Region

#Region "Screen State"

        ''' <summary>
        ''' Snapshots four values from the current fields: whether ClientInvoiceSummaryID is absent,
        ''' whether it is present, whether SentDateTime has a value, and ExactMatch of the summary
        ''' checkbox's IsChecked against False.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .ClientInvoiceSummaryID.HasValue, .ClientInvoiceSummaryID.HasValue, .SentDateTime.HasValue, Common.Helpers.GeneralHelpers.ExactMatch(.IsPrintEmailInvoiceSummaryCheckBox.IsChecked, False))
            End With
        End Function


        ''' <summary>
        ''' Resets the state permissions first and then sets NoAccess only where a rule holds, so a
        ''' restriction from an earlier call does not linger. For example, if the summary box is
        ''' unchecked the individual box gets NoAccess; after it is rechecked, the reset clears that
        ''' and nothing sets it again. ApplyPermissionType runs last, so the controls change only
        ''' after all rules are set.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' The save button is reset and applied along with the others, although no
                    ' state rule here restricts it.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .IsMarkAsSentCheckBox.ControlPermissions.ResetState()
                    .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.ResetState()

                    If _currentState.HasSentDateTime Then
                        .IsMarkAsSentCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.NoAccess
                    End If
                    If _currentState.IsNotPrintEmailInvoiceSummary Then
                        .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.NoAccess
                    End If

                    .IsMarkAsSentCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.ExceptionStop, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Save / Cancel"

        ''' <summary>
        ''' Does nothing unless Save has Write permission and the binder's Main_PreSave passes.
        ''' Main_Save's message is shown whether or not the save succeeded. An exception is logged
        ''' and ends the method with no post-save step.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As EventArgs)
            Dim isOK As Boolean = True
            Dim isAllowPostSave As Boolean = True
            Dim isSaveHappened As Boolean = False

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Write Then Return
                If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
                    If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    isOK = _cfg.CustomMethodResult.Success

                    If isOK Then isSaveHappened = True

                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                If isOK And isAllowPostSave Then
                    ' On success, IsCloseOnSave sets DialogResult to OK. Otherwise, unless
                    ' IsResetOnSave is set, the screen is re-initialised with the current
                    ' ClientInvoiceSummaryID copied into SpawnParameters before Refresh.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.ClientInvoiceSummaryID = .ClientInvoiceSummaryID
                        _cfg.Refresh()
                    End If
                End If

                ' A separate block from the one above, so when IsCloseOnSave and IsResetOnSave are
                ' both True, DialogResult becomes OK and the screen is also reset and refreshed.
                ' This path leaves SpawnParameters unchanged.
                If isOK And isAllowPostSave Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub


        ''' <summary>
        ''' Sets DialogResult to Cancel with no permission or dirty check; the Alt+C path checks
        ''' Write permission before calling it.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

#End Region

    End Class
End Namespace
