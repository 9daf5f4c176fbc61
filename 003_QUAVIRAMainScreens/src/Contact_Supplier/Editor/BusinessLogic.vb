' Drives a contact editor dialog: keyboard shortcuts, field-change tracking, enabling the Save,
' Cancel and Delete buttons, and the save, cancel and delete actions. Each field-change handler
' sets DataBinder.IsDirty and then calls Main_RefreshControlPermissions, which combines that flag
' with Main_IsValid and ContactID to set each button's modal permission. All shared state is
' reached through the Configuration given to the constructor: fields, data binder, dialog form and
' the save-behaviour flags. Exceptions in handlers go to SetAbortAndClose, and each Finally block
' calls MainForm.ScreenCriticalError once the abort flag is set.
Option Explicit On 

Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports Security = CloudStreet.WinForms.Security


Namespace Contact_Supplier.Editor
Public Class BusinessLogic
	''' <summary>
	''' Single source for the screen's fields, data binder, dialog form and flags; every method here
	''' reads or changes state through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Assigned only by RefreshState, so CurrentState returns Nothing until RefreshState has run
	''' once.
	''' </summary>
	Private _currentState As State


#Region " Constructor "

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#End Region


#Region " State Property "

	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property

#End Region


#Region " Event Generated Methods "

	''' <summary>
	''' F7 and F8 move focus from the active control, passing False and True to SelectNextControl.
	''' F12 and F11 only highlight the Save and Cancel buttons. Alt+S and Alt+C run the click
	''' handlers, but only when the button currently has Edit permission.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		Try
			With _cfg

				' Branches are tested in order and the first match wins. Pressing F12 with Alt
				' held still only highlights Save.
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Exit Try

				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Exit Try

				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
					Exit Try

				ElseIf e.Alt And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
						.Fields.MainSaveButton.Select()
						' Invoked through the configuration's BusinessLogic with no sender or
						' arguments. MainSaveButton_Click checks the Edit permission again itself.
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					' Exit Try still runs the Finally block, so the critical-error check happens
					' on every path out of this method.
					Exit Try

				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
					Exit Try

				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Exit Try

				End If

			End With

		Catch dex As ScreenDataException
			' A ScreenDataException keeps its own error type, parameter text and user message. Any
			' other exception is reported as Unhandled with the exception attached.
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			' SetAbortAndClose only sets the flag. The screen is torn down here, after the handler
			' has finished.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	''' <summary>
	''' Every change handler below follows this pattern: mark the binder dirty first, then refresh
	''' the buttons so they see the new dirty state.
	''' </summary>
	Public Sub EmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				' Passes 0 as the interaction type and no grid name. The method does not read
				' either argument.
				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub FirstNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub HomePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub IsKeyContactCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub IsPOContactCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub LastNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub MobilePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub OfficePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub PositionTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

	Public Sub TitleIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(0, Nothing)

			End With

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

#End Region

#Region " Control Permissions "

	''' <summary>
	''' Recomputes button permissions from three inputs: the dirty flag, Main_IsValid and whether
	''' ContactID is set. Example: a field has changed but LastNameTextBox.Value is Nothing, so
	''' dataChanged is True and isValid is False. Save becomes ReadonlyUI, Cancel shows
	''' "&amp;Cancel" and stays Edit, and Delete depends only on ContactID.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
		With _cfg.Fields

			Dim dataChanged As Boolean = _cfg.DataBinder.IsDirty
			Dim isValid As Boolean = True

			If Not Main_IsValid() Then isValid = False

			' Static, so the value survives between calls on the same instance.
			Static LastDataChanged As Boolean
			Dim SaveUIType As CloudStreet.WinForms.Security.PermissionType
			Dim CancelUIType As CloudStreet.WinForms.Security.PermissionType

			If dataChanged <> LastDataChanged Then
				LastDataChanged = dataChanged
				If dataChanged Then
					SaveUIType = Security.PermissionType.Readonly
					CancelUIType = Security.PermissionType.ReadonlyUI
				Else
					SaveUIType = Security.PermissionType.Edit
					CancelUIType = Security.PermissionType.Edit
				End If
			End If

			''==== Save
			If dataChanged AndAlso isValid Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadonlyUI
			End If

			''==== Cancel
			If Not dataChanged Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit

			''==== Delete
			If .ContactID IsNot Nothing Then
				.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
			Else
				.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadonlyUI
			End If
		End With

	End Sub

	''' <summary>
	''' The only validation rule is that LastNameTextBox.Value is not Nothing. The other fields
	''' never make the form invalid.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields

			If .LastNameTextBox.Value Is Nothing Then
				Return False
			Else
				Return True
			End If

		End With

	End Function

	''' <summary>
	''' Builds State from ContactID. The first flag is True when there is no ContactID and the
	''' second when there is one, so the two are always opposite.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(
			 .ContactID Is Nothing,
			 .ContactID IsNot Nothing
			)
		End With
	End Function

	''' <summary>
	''' Captures the new state first, then resets and re-applies permissions on the Save and Delete
	''' buttons. Errors go through the same abort path as the event handlers.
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

		Catch dex As ScreenDataException
			_cfg.SetAbortAndClose(dex.ErrorType, dex.Message, Nothing, dex.ParameterText, dex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ScreenErrorTypes.Unhandled, Nothing, ex, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)

		End Try
	End Sub

#End Region


#Region " Control Event Methods "

	''' <summary>
	''' Returns without action unless Save has Edit permission and Main_PreSave succeeds. This
	''' method has no Try block, so exceptions from the data binder reach the caller.
	''' </summary>
	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim saveOK As Boolean = True
		Dim doClose As Boolean = True
		Dim IsDataChanged As Boolean = False

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Edit Then Exit Sub
			If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
			' When Main_Save returns False, none of the close or refresh steps below run and the
			' screen stays as it is.
			saveOK = _cfg.DataBinder.Main_Save
			If saveOK Then IsDataChanged = True

			If saveOK And doClose Then
				' IsCloseOnSave ends the dialog with OK. Otherwise, if IsResetOnSave is off, the
				' screen is reinitialised from the current ContactID.
				If _cfg.IsCloseOnSave Then
					_cfg.DialogForm.DialogResult = DialogResult.OK
				Else
					If Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						' Copies the field's ContactID into the spawn parameters before Refresh,
						' so the rebuilt screen opens on that contact.
						_cfg.SpawnParameters.ContactID = .ContactID
						_cfg.Refresh()
					End If
				End If
			End If

			' Checked separately from IsCloseOnSave. If both flags are set, the dialog gets OK and
			' the screen is also reinitialised, without the ContactID being copied.
			If saveOK And doClose AndAlso _cfg.IsResetOnSave Then
				_cfg.IsInitialised = False
				_cfg.Refresh()
			End If

		End With

	End Sub

	''' <summary>
	''' Closes with Cancel straight away. No check for unsaved changes is made here.
	''' </summary>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields

			_cfg.DialogForm.DialogResult = DialogResult.Cancel

		End With

	End Sub

	''' <summary>
	''' Proceeds only on an explicit Yes. The dialog closes with OK only when DataBinder.Delete
	''' returns True; on False it stays open.
	''' </summary>
	Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then
				Exit Sub
			End If
			Dim result As Boolean = False
			result = _cfg.DataBinder.Delete()
			If result Then
				_cfg.DialogForm.DialogResult = DialogResult.OK
			End If
		End With

	End Sub

#End Region

End Class
End Namespace
