' Drives the Login screen: field edits, key presses and button clicks arrive here and are routed
' through a shared pattern that maps any exception to the configuration's abort state, then
' escalates to MainForm.ScreenCriticalError. Every edit marks the DataBinder dirty and recomputes
' button states, so the Save ("OK") button is enabled only when something changed and all three
' inputs are present. PostInitialise_Action must run before the instance combo box is used,
' because it builds the table whose SERVER, DATABASE and SECURITYWEBSERVICEURL columns the
' selection, password-reset and connection logic read back. Save and Cancel finish by setting the
' dialog result.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Login_Instance.Editor


Public Class BusinessLogic

    ''' <summary>
    ''' The configuration passed in is the single shared hub: fields, data binder, dialog form and
    ''' abort state are all reached through it.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

#Region "System Generated Event Handlers"
                        
    ''' <summary>
    ''' Has no Try/Catch of its own, so an exception from the reset action propagates to whatever
    ''' raised the Click event.
    ''' </summary>
    Public Sub Main_PasswordResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.BusinessLogic.Main_PasswordResetButton_Action(sender, e)
            
        End With
                                    
    End Sub
    
    ''' <summary>
    ''' Runs key checks in order, and each matched key exits except Enter. Unmatched keys fall
    ''' through to KeyDownHandler_Action for the Alt+F5 case.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                ' System Generated
                ' Trap 'Enter' key pressed
                '-------------------------
                If e.KeyCode = Keys.Enter Then
                    ' Enter does not exit, so the remaining checks still run and
                    ' KeyDownHandler_Action is still reached. The save itself does nothing unless
                    ' the Save button is currently Enabled.
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

                'Auto - Map Keys
                'F7 = Select Back Control
                'F8 = Select Forward Control
                If e.KeyCode = Keys.F7 Then
                    ' F7 and F8 move focus backwards or forwards from the active control, wrapping
                    ' at either end; see Configuration.SelectNextControl.
                    .SelectNextControl(CType(.Screen.ActiveControl, Windows.Forms.Control), False)
                    Exit Sub
                End If
                If e.KeyCode = Keys.F8 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Windows.Forms.Control), True)
                    Exit Sub
                End If

                '------- Standard Mapped Keys --------
                'F12 = Save
                If e.KeyCode = Keys.F12 Then
                    ' F12 only highlights the Save button and does not save; saving from the
                    ' keyboard goes through Enter or Alt+S.
                    .Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If

                'ALT+S + Condition
                If e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S saves only when the button's current permission is Enabled. Alt+S is
                    ' consumed even when the button is not enabled.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                'F11 = Cancel
                '-------------
                If e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If
                
                'ALT+C + Condition
                If e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C cancels only when the Cancel button is Enabled.
                    ' Main_RefreshControlPermissions always sets it Enabled, so in practice this
                    ' closes the dialog with Cancel.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With
            
            KeyDownHandler_Action(e)

        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are passed through unchanged.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            
        Catch ex As Exception
            ' Any other exception is recorded as a system error with the exception object
            ' attached.
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)
            
        Finally
            ' Runs even after success, so an abort state already set on the configuration is
            ' escalated here too.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            
        End Try
    End Sub

    Public Sub PasswordNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Any keystroke marks the screen dirty. The refresh that follows is what enables
                ' Save once all inputs are present.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChange)
                
            End With
            
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)
            
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            
        End Try
    End Sub

    Public Sub UserNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChange)
                
            End With
            
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)
            
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            
        End Try
    End Sub

    Public Sub AppInstanceComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChange)
                ' Marks dirty and refreshes permissions before copying server and database from
                ' the new selection.
                _cfg.BusinessLogic.AppInstanceComboBox_SelectedValueChanged_Action()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ScreenErrorTypes.SystemError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The Save button is enabled only when the data binder is dirty and Main_IsValid passes.
    ''' Example: if only a username has been typed, the state is dirty but the password is Nothing,
    ''' so Save stays Disabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Static permCacheIsDirty As Boolean
        Dim permIsDirty As CloudStreet.WinForms.Security.PermissionType
        Dim permNotIsDirty As CloudStreet.WinForms.Security.PermissionType
        
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                            
            ' Save Button
            Dim canSave As Boolean = True
            If Not Main_IsValid() Then canSave = False
            If isDirty <> permCacheIsDirty Then
                permCacheIsDirty = isDirty
                If isDirty Then
                    permIsDirty = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]
                    permNotIsDirty = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    permIsDirty = CloudStreet.WinForms.Security.PermissionType.Enabled
                    permNotIsDirty = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If
            End If

            If isDirty AndAlso canSave Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
                            
            ' Cancel Button
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                            
        End With
        
    End Sub

    ''' <summary>
    ''' Checks only for Nothing, so any value that is not Nothing passes regardless of its content.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            If .PasswordNameTextBox.Value Is Nothing Then Return False
            If .UserNameTextBox.Value Is Nothing Then Return False
            If .AppInstanceComboBox.SelectedValue Is Nothing Then Return False

        End With

        Return True

    End Function

                                    
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim passedChecks As Boolean = True
        Dim passedValidityChecks As Boolean = True
        Dim isSave As Boolean = False

        With _cfg.Fields

            ' Every save path (button click, Enter, Alt+S, EnterKeyPressed) passes through here,
            ' so none of them can save while the button is not Enabled.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub

            passedChecks = True

            isSave = True
        End With

        If passedChecks And passedValidityChecks Then

            ' With the defaults IsCloseOnSave = True and IsResetOnSave = False, a save just sets
            ' DialogResult OK for the caller. With IsCloseOnSave = False, one of the two branches
            ' below reinitialises and refreshes.
            If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            Else
                If Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
                                            
        End If
                       
        If passedChecks And passedValidityChecks Then
            ' When reset-on-save is set, clearing IsInitialised makes Refresh rebind the controls
            ' and rerun PostInitialise_Action. This happens even after the OK result has been set.
            If _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End If

    End Sub
                                    
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Sets DialogResult Cancel without checking dirty state or asking for confirmation.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        End With
    End Sub

    Public Sub AppInstanceComboBox_SelectedValueChanged_Action()
        With _cfg.Fields
            If .AppInstanceComboBox.SelectedValue IsNot Nothing Then
                ' Reads the DATABASE and SERVER columns of the row built in PostInitialise_Action;
                ' a cleared selection leaves the previous names in place.
                .DatabaseName = .AppInstanceComboBox.SelectedDataRow.Field(Of String)("DATABASE")
                .ServerName = .AppInstanceComboBox.SelectedDataRow.Field(Of String)("SERVER")

            End If

        End With
    End Sub

    ''' <summary>
    ''' Called from Configuration.Refresh while the screen is not initialised, that is on first show
    ''' and after a reset-on-save.
    ''' </summary>
    Friend Sub PostInitialise_Action()

        With _cfg.Fields

            ' Set initial control
            If String.IsNullOrEmpty(CStr(.UserNameTextBox.Value)) Then
                _cfg.InitialControl = .UserNameTextBox
            Else
                _cfg.InitialControl = .PasswordNameTextBox
            End If

            .VersionTextBox.Value = VersionHelper.GetAssemblyVersionAsString()

            .AppInstanceComboBox.IsAutoComplete = False
            
            ' Builds the combo box source with one row per entry in MAINFORMSV.AppInstances. The
            ' row's list index becomes INSTANCEID, so the third instance gets INSTANCEID 2.
            Dim dtAppInstances As New DataTable
            dtAppInstances.Columns.Add(New DataColumn("INSTANCEID", GetType(Int32)))
            dtAppInstances.Columns.Add(New DataColumn("INSTANCENAME", GetType(String)))
            dtAppInstances.Columns.Add(New DataColumn("SERVER", GetType(String)))
            dtAppInstances.Columns.Add(New DataColumn("DATABASE", GetType(String)))
            dtAppInstances.Columns.Add(New DataColumn("SECURITYWEBSERVICEURL", GetType(String)))

            For Each oLocalsAppInstance As Main.Models.AppInstance In MAINFORMSV.AppInstances
                Dim dr As DataRow = dtAppInstances.NewRow()
                dr("INSTANCEID") = MAINFORMSV.AppInstances.IndexOf(oLocalsAppInstance)
                dr("INSTANCENAME") = oLocalsAppInstance.AppInstanceName
                dr("SERVER") = oLocalsAppInstance.Server
                dr("DATABASE") = oLocalsAppInstance.Database
                dr("SECURITYWEBSERVICEURL") = oLocalsAppInstance.SecurityWebServiceURL
                dtAppInstances.Rows.Add(dr)

            Next
                                    
            ' The combo box uses INSTANCEID as its value and shows INSTANCENAME.
            .AppInstanceComboBox.Initialize(dtAppInstances, "INSTANCEID", "INSTANCENAME")
            ' Restores the last instance from persistent settings if one is saved; otherwise it
            ' selects INSTANCEID 0, the first instance in the list.
            If WFSV.PersistentSettings.LastAppInstance IsNot Nothing Then
                .AppInstanceComboBox.SelectedValue = WFSV.PersistentSettings.LastAppInstance

            Else
                .AppInstanceComboBox.SelectedValue = 0
                
            End If

            ' Enter inside either text box also goes through the Save button's permission check in
            ' MainSaveButton_Click.
            AddHandler .UserNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
            AddHandler .PasswordNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click

        End With
    End Sub

    ''' <summary>
    ''' Needs a username and a confirmed Yes before calling SecurityHelper.PasswordReset. The
    ''' address sent is the SECURITYWEBSERVICEURL of the selected instance row.
    ''' </summary>
    Public Sub Main_PasswordResetButton_Action(ByVal sender As System.Object, ByVal e As EventArgs)
        With _cfg.Fields
            If .UserNameTextBox.Value Is Nothing Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Please enter 'Username'", False)
                Exit Sub
            End If
            
            If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to reset your password?", False) <> DialogResult.Yes Then
                Exit Sub
            End If

            Dim oJobHelperResult As JobHelperResult
            oJobHelperResult = SecurityHelper.PasswordReset(CStr(.UserNameTextBox.Value), .AppInstanceComboBox.SelectedDataRow.Field(Of String)("SECURITYWEBSERVICEURL"))
            ' On a critical error the helper's message is shown and the success text is skipped.
            If oJobHelperResult.IsCriticalError Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(oJobHelperResult.CriticalErrorMessage, False)
                Exit Sub
            End If

            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
                        String.Format("Your password reset request has been submitted.{0}{1}You will receive an email containing instructions on how to reset your password.", _
                                        ControlChars.NewLine, ControlChars.NewLine), False)
        End With
    End Sub

    ''' <summary>
    ''' Alt+F5 sets IsFullLogin and closes the dialog with Cancel; the flag is what lets a caller
    ''' tell this apart from a plain cancel.
    ''' </summary>
    Friend Sub KeyDownHandler_Action(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg.Fields
            If e.Alt AndAlso e.KeyCode = Keys.F5 Then
                .IsFullLogin = True
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                Exit Sub
                
            End If
        End With
        
    End Sub
    
End Class


End Namespace
