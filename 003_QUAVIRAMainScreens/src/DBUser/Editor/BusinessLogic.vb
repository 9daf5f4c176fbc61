' Runs the screen logic for editing one database user record. It handles keyboard shortcuts, marks
' the data binder dirty when any edited field changes, and recomputes which of the Save, Cancel
' and Delete buttons can be used. It also locks the username once the record exists. Saving runs
' in a fixed order: a permission check, the binder's pre-save, a confirmation if the email
' changed, the binder's save, then close, reload or reset of the screen, and a message telling the
' user what was sent. The key handler, the field handlers and RefreshState record any exception
' through SetAbortAndClose. Their Finally block then shows the critical-error screen when the
' abort flag is set.
Option Explicit On

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports CSBLLogic = CloudStreet.WinForms.BusinessLogic

Namespace DBUser.Editor

''' <summary>
''' Works against the screen's Configuration, which exposes the field controls, the data binder, the
''' dialog form and the abort flags that every method here reads or updates.
''' </summary>
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Holds Nothing until RefreshState first runs, so CurrentState must not be read before that
  ''' call.
  ''' </summary>
  Private _currentState As State

#Region " Constructors "

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Properties "

  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

#End Region

#Region " Methods "

#Region " Form Level Methods "

  ''' <summary>
  ''' Maps F7 and F8 to focus moves from the active control and F12 and F11 to button highlights.
  ''' Alt+S and Alt+C run Save and Cancel, but only while that button's current permission is
  ''' Editable.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
            .Fields.MainSaveButton.Select()
            ' Sender and event arguments are Nothing here; MainSaveButton_Click checks its own
            ' permission again, so calling it directly cannot bypass a disabled button.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With

    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      ' A ScreenDataException keeps its own error type, parameter text and user-facing message;
      ' any other exception is recorded as Unknown together with the exception itself.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      ' The Finally block runs on success too, so the critical-error screen only appears when one
      ' of the catches, or earlier code, has set the abort flag.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region " Control Event Handlers "

  ''' <summary>
  ''' Every field-change handler below follows the same pattern: set IsDirty, then recompute the
  ''' button permissions. For example, typing a display name while the other mandatory fields are
  ''' filled makes Save Editable.
  ''' </summary>
  Public Sub CurrentLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub DisplayNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub EmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub IsAccountManagerCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub OfficePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub UserInitialsTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub UserNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Before marking the record dirty, this reads the ISWEBUSER flag of the chosen role into
  ''' IsWebUser. Clearing the role sets IsWebUser to False, and that value later decides which
  ''' post-save message is shown and whether an email change needs confirming.
  ''' </summary>
  Public Sub UserRoleIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If .UserRoleIDComboBox.SelectedValue.HasValue Then
          .IsWebUser = DataLayer.DBUserRole.Get(False, .UserRoleIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.DBUserRole.Fields.ISWEBUSER, True)
        Else
          .IsWebUser = False
        End If
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.EnterSelect)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region " Main Control Permissions "

  ''' <summary>
  ''' Remembers the dirty flag between calls to Main_RefreshControlPermissions and starts as False,
  ''' so the first call on a clean screen counts as no change.
  ''' </summary>
  Private oldIsDirty As Boolean

  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
    'Called when ever the screen receives a notification that something has changed
    ' which could affect which buttons are available.  All mutually exclusive button
    ' pairs must be toggled together (IsVisible flags flipped as well.)
    With _cfg.Fields
      Dim saveButtonPermissionTrue As PermissionType
      Dim saveButtonPermissionFalse As PermissionType

      ' Dirty and valid are read fresh on every call; the button permissions below depend only on
      ' these two values and on DBUserID.
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty          'A Boolean meaning the screen has been modified and needs Saving.
      Dim isValid As Boolean = True
      'Determine if the Main_IsValid condition is met.  If not set a flag that will force the save button enabled
      If Not Main_IsValid() Then
        isValid = False
      End If


      'Needs to be DirtyControl
      If Not (isDirty = oldIsDirty) Then
        'if the status of IsDirty has not changed we do not need to update the permissions
        oldIsDirty = isDirty
        'double negatives.  If not readonly default to edit permission other wise to read
        If isDirty Then
          saveButtonPermissionTrue = PermissionType.ReadOnly
          saveButtonPermissionFalse = PermissionType.NotAvailable
        Else
          saveButtonPermissionTrue = PermissionType.Editable
          saveButtonPermissionFalse = PermissionType.Editable
        End If
      End If

      'Set the IsValid Controlpermission flag
      If (isDirty AndAlso isValid) Then
        ' Save is offered only when something changed and all mandatory fields are present. A
        ' dirty screen with a blank email address leaves Save NotAvailable.
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotAvailable
      End If

      'Change text to Close on IsDirty (if any changes were made only ask for confirmation if more than one change was made)
      If Not isDirty Then

        ' On a clean screen the button keeps its default caption. Otherwise the ampersand in the
        ' caption makes C an access key, matching the Alt+C shortcut in KeyDown.
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

      ' Only a record that already has a DBUserID can be deleted, so a new unsaved user never gets
      ' a Delete button.
      If .DBUserID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.NotAvailable
      End If
    End With
  End Sub

  ''' <summary>
  ''' A mandatory field counts as missing when its Value is Nothing, and the role counts as missing
  ''' when the combo box has no selected value; any one gap returns False immediately.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    'Returns a boolean if none of the mandatory fields are null
    With _cfg.Fields
      If .DisplayNameTextBox.Value Is Nothing Then Return False
      If .EmailAddressTextBox.Value Is Nothing Then Return False
      If .UserInitialsTextBox.Value Is Nothing Then Return False
      If .UserNameTextBox.Value Is Nothing Then Return False
      If Not .UserRoleIDComboBox.SelectedValue.HasValue Then Return False
    End With
    Return True
  End Function

#End Region

#Region " State Logic "

  Protected Function GetState() As State
    With _cfg.Fields
      ' Exactly one of the two flags is true: the first when there is no DBUserID (a new record),
      ' the second when there is one. RefreshState reads the second as Edit.
      Return New State(Not (.DBUserID.HasValue), .DBUserID.HasValue)
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        ' Each control's state permission is reset first, so a ReadOnly username from a previously
        ' loaded record does not carry over when the screen switches to a new record.
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .UserNameTextBox.ControlPermissions.ResetState()    'This record can be created New or be Updated.
        If _currentState.Edit Then                          'However the username cannot be changed once it is created
          .UserNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If

        ' The permissions are only pushed to the controls after the state has been set, so the
        ' ReadOnly lock takes effect in the same pass.
        .UserNameTextBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Unknown, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region " Screen Action Button Events "

  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim saveSuccess As Boolean = True
    ' Final is always True here, so the post-save branches depend only on whether the binder
    ' reported a successful save.
    Dim final As Boolean = True
    Dim synchronisationSuccess As Boolean = False

    With _cfg.Fields

      'Break out of function if button isn't enabled
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editable Then
        Exit Sub
      End If

      'PreSave code: Save down
      If Not (_cfg.DataBinder.Main_PreSave()) Then
        Exit Sub
      End If

      'business logic Checks and processing
      'If the business logic check fails exit the function

      If Not _cfg.BusinessLogic.Main_PreSave_Action() Then
        Exit Sub
      End If

      'Save : Save down
      saveSuccess = _cfg.DataBinder.Main_Save()

      'set sync success to true if record has saved
      If saveSuccess Then
        synchronisationSuccess = True
      End If


      'post save code : Save down
      'Post Save Information for the user
      If saveSuccess And final Then
        ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save applies, the
        ' screen reloads with the saved DBUserID, so GetState then reports Edit and the username
        ' field becomes ReadOnly.
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then
          'Reload the screen so as to lock and open fields.
          _cfg.IsInitialised = False
          _cfg.SpawnParameters.DBUserID = .DBUserID
          _cfg.Refresh()
        End If
      End If


      ' Runs after a failed save as well, but Main_PostSave_Action returns immediately when it
      ' receives False, so only a successful save shows a message.
      _cfg.BusinessLogic.Main_PostSave_Action(saveSuccess)

      'Control if the form is reset after the save
      If saveSuccess And final Then
        ' The reset runs after the post-save message, so the message can still read the field
        ' values that the reset would clear.
        If _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If

    End With

  End Sub


  ''' <summary>
  ''' Closes the dialog with Cancel at once; unsaved changes are dropped without a confirmation
  ''' prompt.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Action for Cancel Button
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub


  ''' <summary>
  ''' Deletes only after the user answers Yes. The dialog closes with OK only when the binder
  ''' reports success; otherwise the screen stays open.
  ''' </summary>
  Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Dim success As Boolean

      ' Action for Delete Button
      Dim result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")
      If result = DialogResult.Yes Then
        success = False
        success = _cfg.DataBinder.Delete()

        If success Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If

    End With
  End Sub

#End Region

#End Region

#Region "Screen Specific Event Calls"

  ''' <summary>
  ''' Chooses a message from the record's prior state. No PrevDBUserID means the user was just
  ''' added, and the text then depends on single sign-on first, then web user. The return value is
  ''' always True, so a failure here never undoes the save.
  ''' </summary>
  Friend Function Main_PostSave_Action(ByVal isTabSuccess As Boolean) As Boolean
    'This routine is the place to execute business logic processes which need to be run 
    'on the successful conclusion of a tab save. These processes cannot affect the success 
    'or failure of the save - but can be used for things that need to happen after the save.


    If isTabSuccess = False Then
      Return True
    End If

    With _cfg.Fields

      If .PrevDBUserID Is Nothing Then

        If .IsSingleSignOn = True Then
          MessageBoxHelper.ShowOK($"The User '{.DisplayNameTextBox.Value}' has been added.{vbNewLine}{vbNewLine}They will receive an email containing instructions on how to log in as a Single Sign On User.")
        ElseIf .IsWebUser = True Then
          MessageBoxHelper.ShowOK($"The User '{.DisplayNameTextBox.Value}' has been added.{vbNewLine}{vbNewLine}They will receive an email containing instructions on how to verify their email address and set their password.")
        Else
          MessageBoxHelper.ShowOK($"The User {.DisplayNameTextBox.Value} has been added.{vbNewLine}{vbNewLine}They will receive an email containing their username and a temporary password. They will be required to change their password on first login.")
        End If

      ElseIf ((.IsWebUser Is Nothing OrElse .IsWebUser = True) AndAlso .PrevEmailAddress <> .EmailAddressTextBox.Value AndAlso .IsWebUser.HasValue) Then
        MessageBoxHelper.ShowOK($"The User Email Address has been changed.{vbNewLine}{vbNewLine}They will receive an email containing instructions on how to verify their new email address and set their password.")
      End If

    End With

    Return True 'Success so we can commit the transaction

  End Function

#End Region

#Region "Pre Save Actions"
  Public Function Main_PreSave_Action() As Boolean
    With _cfg.Fields
      ' A new record with no DBUserID is treated as not a web user, so adding a user never
      ' triggers the email-change confirmation.
      Dim isWebUser = If(.DBUserID IsNot Nothing, .IsWebUser, False)

      ' As in the post-save check, this only fires for an existing web user whose email was
      ' changed. Choosing OK lets the save continue and Cancel aborts it.
      If (isWebUser Is Nothing OrElse isWebUser = True) AndAlso .PrevEmailAddress <> .EmailAddressTextBox.Value AndAlso isWebUser.HasValue Then
        Dim result As DialogResult = MessageBoxHelper.ShowOKCancel("Are you sure you want to change this user's email address? The user will be sent an email asking them to verify the new address.")
        Return result = DialogResult.OK
      End If

    End With
    Return True
  End Function
#End Region

End Class

End Namespace
