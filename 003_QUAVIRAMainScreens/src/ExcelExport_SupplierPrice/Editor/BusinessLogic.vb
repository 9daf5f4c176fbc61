' Handles the export editor's keyboard shortcuts, button permissions, and the save and cancel
' flow, all through the shared configuration. On save, MainSaveButton_Click stops unless the save
' button is Enabled, then calls Main_PreSave_Action. That method disables both buttons, runs
' CustomMethods.Export under an hourglass, and re-enables the buttons only if the export fails.
' After a successful export, the dialog result is set to OK or the form is refreshed, depending on
' the configuration's save flags. Errors raised by shortcuts are recorded with SetAbortAndClose
' and reported through MainForm.ScreenCriticalError.
Option Explicit On
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers


Namespace ExcelExport_SupplierPrice.Editor
    Public Class BusinessLogic

    #Region " Constructors "

		''' <summary>
		''' Shared configuration giving access to the screen, fields, dialog form and the other
		''' editor parts.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

	#End Region

	#Region " Events "

		''' <summary>
		''' F7 and F8 move focus backward and forward from the active control, while F11 and F12
		''' only highlight the buttons. Alt+S and Alt+C run the click handlers only when that
		''' button's current permission is Enabled. Because = binds tighter than And, the test reads
		''' e.Alt And (KeyCode = S).
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							_cfg.Fields.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With

			Catch exData As QUAVIRA.Common.Structures.ScreenDataException
				' The screen exception's error type, parameter text and user message are passed
				' through unchanged.
				_cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage)

			Catch ex As Exception
				' Any other exception is recorded as an unspecified critical error, with the
				' exception itself attached.
				_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.CriticalErrorType.Unspecified, Nothing, ex, Nothing)

			Finally
				' Runs after either catch or none; the critical-error handling happens only if an
				' abort was recorded.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

	#End Region

		''' <summary>
		''' Last editable state applied; it starts False, so the first refresh sees a change.
		''' </summary>
		Private _editable As Boolean


		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			With _cfg.Fields


				'Configure Edit and Save legacy security. 
				Dim enabled As Boolean = True
				Dim ruleType As Boolean = True
				Dim newPermission As PermissionType
				Dim newModalPermission As PermissionType

				' Entered only when the state changes; the first call moves _editable from False
				' to True.
				If enabled <> _editable Then
					_editable = enabled
					If enabled Then
						newPermission = PermissionType.Editable
						newModalPermission = PermissionType.Disabled
					Else
						newPermission = PermissionType.Enabled
						newModalPermission = PermissionType.Enabled
					End If

				End If

				' With both flags set True above, Save always gets an Enabled modal permission
				' here.
				If enabled AndAlso ruleType Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			End With
		End Sub

	#Region "Button"


		''' <summary>
		''' Exits unless Save is Enabled or the export fails. Otherwise there are three cases:
		''' IsCloseOnSave alone sets the dialog result to OK, IsResetOnSave refreshes the form, and
		''' with neither flag set the form is refreshed by the branch that follows.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    		Dim saveSuccess As Boolean = True
			Dim encounteredValidationIssue As Boolean = True
			Dim saveSuccessful As Boolean = False
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

					If _cfg.BusinessLogic.Main_PreSave_Action() = False Then Exit Sub

				saveSuccess = True
				saveSuccessful = True


				If saveSuccess And encounteredValidationIssue Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						'This call will automatically populate the field with the transient variable data.
						'This is crucial before running the timer event!!
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If

				' This is a separate check from the one above, so with both IsCloseOnSave and
				' IsResetOnSave set, the result becomes OK and the form is still refreshed.
				If saveSuccess And encounteredValidationIssue Then
					If _cfg.IsResetOnSave Then
						'Ensures the form is going to reset itself.
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If

			End With
		End Sub

		''' <summary>
		''' Sets the Cancel result without checking permission; the Alt+C shortcut checks it before
		''' calling.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub

	#End Region

	#Region " Functions "

		''' <summary>
		''' Enables both buttons after initialisation; Main_PreSave_Action disables them for the
		''' length of an export.
		''' </summary>
		Friend Sub PostInitialise_Action()
			With _cfg.Fields
				.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
				.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
			End With
		End Sub


		''' <summary>
		''' Returns whether the export succeeded. Both buttons are disabled and applied at once, so
		''' they cannot be clicked while the export runs. The hourglass is hidden once Export
		''' returns.
		''' </summary>
		Friend Function Main_PreSave_Action() As Boolean
			With _cfg.Fields

				MousePointerHelper.ShowUIHourGlass()

					'Set control state

					.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
					.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainCancelButton.ControlPermissions.ApplyPermissionType()

				Dim result As ICustomMethodResult = _cfg.CustomMethods.Export()
				MousePointerHelper.HideUIHourGlass()
				' On failure, any user message is shown and both buttons are re-enabled. On
				' success they stay disabled.
				If Not (result.Success) Then
					If result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage, False)

						.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
						.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
						.MainSaveButton.ControlPermissions.ApplyPermissionType()
						.MainCancelButton.ControlPermissions.ApplyPermissionType()

				End If

				Return result.Success
			End With
		End Function

	#End Region

	End Class
End Namespace
