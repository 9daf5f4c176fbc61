' Drives a client editor screen: keyboard shortcuts, field-change events, save, cancel and the
' enabling of the Save and Cancel buttons. Each field-change handler marks the data binder dirty
' and then calls Main_RefreshControlPermissions. That method permits Save only while the data is
' dirty and Main_IsValid passes, and it switches the Cancel caption. RefreshState builds a State
' snapshot from the ID fields and applies state-based permissions to the Save button and the
' agency check box. Every member reads and writes the same configuration object (fields, binder,
' dialog form and flags), and most handlers send failures to its abort-and-close mechanism.
Option Explicit On
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.IO
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DomainClasses
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Mappers
Imports QUAVIRA.Common.Structures

Namespace Client.Editor
Public Class BusinessLogic
     ''' <summary>
     ''' Screen configuration passed in at construction and never replaced. Every member reaches the
     ''' fields, the data binder, the dialog form and the abort flags through it.
     ''' </summary>
     Private ReadOnly _cfg As Configuration
     ''' <summary>
     ''' Set only by RefreshState, so it stays Nothing until RefreshState has run once.
     ''' </summary>
     Private _currentState As State

     Public Sub New(config As Configuration)
          _cfg = config
     End Sub

     ''' <summary>
     ''' Returns the snapshot taken by the most recent RefreshState, not a fresh reading of the
     ''' fields.
     ''' </summary>
     Friend ReadOnly Property CurrentState As State
          Get
               Return _currentState
          End Get
     End Property

     ''' <summary>
     ''' F7 and F8 move focus from the active control, passing False and True as the direction flag.
     ''' F12 and F11 only highlight a button. Alt+S and Alt+C actually run the Save and Cancel
     ''' actions.
     ''' </summary>
     Public Sub KeyDown(e As KeyEventArgs)
          Try
               With _cfg
                    If e.KeyCode = Keys.F7 Then
                         _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                         _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                         _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                         ' A shortcut bypasses the button's own enabled state, so the Save
                         ' permission is checked here before the click handler is invoked.
                         If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then
                              .Fields.MainSaveButton.Select()
                              ' MainSaveButton_Click has no Try block of its own, so any exception
                              ' it raises lands in the catches below.
                              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                         End If
                    ElseIf e.KeyCode = Keys.F11 Then
                         _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                         ' Same guard as Alt+S: Cancel runs only while its permission is
                         ' Permitted.
                         If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then
                              .Fields.MainCancelButton.Select()
                              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                         End If
                    End If
               End With
          Catch ex As ScreenDataException
               ' A ScreenDataException carries its own error type, parameter text and user
               ' message, and these are passed through unchanged.
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               ' Any other exception is recorded as a generic fatal error with the exception
               ' itself attached.
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               ' Finally runs after a normal exit and after either catch. Control goes to
               ' ScreenCriticalError only when the abort flag is set on the configuration. Most
               ' handlers below repeat this exact pattern.
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Fills the client type name box from the selected client type ID, and clears the name when
     ''' the ID has no value. It does not set IsDirty or refresh permissions.
     ''' </summary>
     Public Sub ClientTypeID_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    If .ClientTypeID.HasValue Then
                         ' The lookup result is cast to CacheItem before the name column is read.
                         ' If it is not a CacheItem, the cast throws and the generic fatal catch
                         ' handles it.
                         .ClientTypeNameTextBox.Value = CType(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.Get(.ClientTypeID), DAL.Framework.CacheItem).GetSingleValue(Of String)(DAL.Silos.ClientType.Fields.CLIENTTYPENAME, True)
                    Else
                         .ClientTypeNameTextBox.Value = Nothing
                    End If
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Any edit to the client name counts as a change. The handlers that follow, one per editable
     ''' field, use the same two steps.
     ''' </summary>
     Public Sub ClientNameTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    ' IsDirty must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads it to decide whether Save can be
                    ' permitted.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Toggling the agency check box counts as an edit in the same way as typing in a text box.
     ''' </summary>
     Public Sub IsWWAgencyCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Each of the three address lines is tracked by its own handler with identical behaviour.
     ''' </summary>
     Public Sub Address1TextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub Address2TextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub Address3TextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub CountryTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub CountyTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' The email text is not checked here. Main_IsValid checks only the client type and the last
     ''' name.
     ''' </summary>
     Public Sub EmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub HomePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' The last name also feeds Main_IsValid, so this refresh can turn Save on or off depending on
     ''' whether the value is Nothing.
     ''' </summary>
     Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub MobilePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub OfficePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     Public Sub PostcodeTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' A new selection in the title combo marks the binder dirty, just as a text edit does.
     ''' </summary>
     Public Sub TitleIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Last of the per-field handlers; it follows the same dirty-then-refresh order.
     ''' </summary>
     Public Sub TownTextBox_TextChanged(sender As Object, e As EventArgs)
          Try
               With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub

     ''' <summary>
     ''' Called after each field change, with the interaction type describing what happened. It
     ''' recomputes Save and Cancel from the binder's dirty flag and the validity check.
     ''' </summary>
     Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
          ' This function gets called every time (theoretically) anything happens on this screen.
          ' SOmetimes that will be when nothing has actually changed. To help prevent an annoying flicker
          ' the function should not change anything in anyway unless something HAS changed, or unless
          ' something NEEDS to be changed.  Typically the first time the screen is loaded things should change.

          '==============================================================================================
          Static previousIsDirty As Boolean

          With _cfg.Fields

               ' If there are commands that deserve to be permanently available then an explicit statement
               ' sets the control to be enabled - these controls don't have to be referred to later.
               ' Everything else should be set to disabled to start with and it should be explicitly enabled
               ' until this point is reached.  In this way it should not be possible to enable buttons
               ' that should be left disabled.
               ' The benefit of this model is that everything becomes disabled at this point, I don't need a 
               ' final function called before the command is executed that says "is everything OK".
               ' Instead if everything is disabled until OK is found it won't allow the command to execute.

               Dim isDirty = _cfg.DataBinder.IsDirty
               ' Starts True, and only a failed Main_IsValid can clear it.
               Dim validAnswer As Boolean = True

               Dim editControlPermission, viewControlPermission As PermissionType

               ' If everything is OK then set the permission level appropriately. Do not simply enable the control
               ' in case if was disabled, it may be disabled for another reason which this code does not understand.
               '--------------------------------------------------------------------------------------------------------

               If Not Main_IsValid() Then validAnswer = False

               ' Runs only on a change of dirty state. For example, with previous False and the
               ' binder now True, the branch runs once and stores True. Later keystrokes then skip
               ' it until the binder becomes clean again.
               If isDirty <> previousIsDirty Then
                    previousIsDirty = isDirty
                    If isDirty Then
                         editControlPermission = PermissionType.ViewOnly
                         viewControlPermission = PermissionType.Disabled
                    Else
                         editControlPermission = PermissionType.Permitted
                         viewControlPermission = PermissionType.Permitted

                    End If
               End If

               ' Save is permitted only when both conditions hold. For example, if the binder is
               ' dirty but ClientTypeID has no value, validAnswer is False and Save is set to
               ' Disabled.
               If isDirty AndAlso validAnswer Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
               Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               ' A clean form gets the button's default caption back. A dirty one shows "&Cancel",
               ' where the ampersand marks C as the mnemonic, matching the Alt+C shortcut in
               ' KeyDown.
               If Not isDirty Then
                    .MainCancelButton.ResetCaption()
               Else
                    .MainCancelButton.Caption = "&Cancel"
               End If

               ' Cancel is permitted in every state, so the user can always leave the screen.
               .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
          End With
     End Sub

     ''' <summary>
     ''' Requires a client type ID and a last name value that is not Nothing. The first missing item
     ''' returns False at once.
     ''' </summary>
     Public Function Main_IsValid() As Boolean
          With _cfg.Fields
               If Not .ClientTypeID.HasValue Then Return False
               If .LastNameTextBox.Value Is Nothing Then Return False
          End With
          Return True
     End Function

     ''' <summary>
     ''' Builds State from three flags: no ClientID (a new record), ClientID present, and
     ''' SalesOrderID present. The third flag is read back later as HasSalesOrderID.
     ''' </summary>
     Protected Function GetState() As State
          With _cfg.Fields
               Return New State(Not .ClientID.HasValue, .ClientID.HasValue, .SalesOrderID.HasValue)
          End With
     End Function


     ''' <summary>
     ''' Rebuilds the state snapshot and reapplies state permissions. Both controls are reset first,
     ''' so a ViewOnly left from an earlier state does not linger.
     ''' </summary>
     Public Sub RefreshState()
          Try
               With _cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .IsWWAgencyCheckBox.ControlPermissions.ResetState()

                    ' A client that already has a sales order gets a read-only agency check box.
                    ' Without one, the check box keeps its reset permission.
                    If _currentState.HasSalesOrderID Then .IsWWAgencyCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly

                    ' The applies come after the reset and the conditional change, so each control
                    ' ends up with the combined result.
                    .IsWWAgencyCheckBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
               End With
          Catch ex As ScreenDataException
               _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
          Catch ex As Exception
               _cfg.SetAbortAndClose(ApplicationErrorType.GenericFatalError, Nothing, ex, Nothing, Nothing, Nothing)
          Finally
               If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
          End Try
     End Sub


     ''' <summary>
     ''' Saves through the data binder and then closes, reloads or resets the screen depending on
     ''' the configuration flags. It has no Try block, so exceptions propagate to the caller.
     ''' </summary>
     Public Sub MainSaveButton_Click(sender As System.Object, e As EventArgs)
          Dim result As Boolean = True
          Dim doTheSave As Boolean = True
          Dim showMessage As Boolean = False

          With _cfg.Fields
               ' Repeats the permission check so that direct calls, such as the one from KeyDown,
               ' cannot save while Save is not permitted.
               If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then Exit Sub
               ' A False result from the pre-save step ends the method without saving and without
               ' any message here.
               If _cfg.DataBinder.Main_PreSave = False Then Exit Sub
               result = _cfg.DataBinder.Main_Save

               If result Then showMessage = True

               If result And doTheSave Then
                    ' With close-on-save, setting DialogResult to OK ends a modal dialog.
                    ' Otherwise the screen is marked uninitialised and refreshed, unless the reset
                    ' path below will do that.
                    If _cfg.IsCloseOnSave Then
                         CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                    Else
                         If Not _cfg.IsResetOnSave Then
                              _cfg.IsInitialised = False
                              _cfg.Refresh()
                         End If
                    End If
               End If


               ' Runs after the block above. Traced cases: close off and reset off refreshes once
               ' above; close off and reset on refreshes once here. With close on and reset on,
               ' DialogResult is set and then the screen is also refreshed here.
               If result And doTheSave Then
                    If _cfg.IsResetOnSave Then
                         _cfg.IsInitialised = False
                         _cfg.Refresh()
                    End If
               End If
          End With
     End Sub

     ''' <summary>
     ''' Sets DialogResult to Cancel without checking for unsaved changes. The cast throws if
     ''' DialogForm is not a Form, and there is no catch here.
     ''' </summary>
     Public Sub CancelButton_Click(sender As System.Object, e As EventArgs)
          With _cfg.Fields
               CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
          End With
     End Sub


End Class
End Namespace
