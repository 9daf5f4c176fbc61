' Runs the till reconciliation details screen. It handles keyboard shortcuts, edits and focus
' changes in the amount and notes boxes, and the save, cancel, delete and confirm actions, all
' through the shared configuration object that holds the fields, data binder and custom methods.
' Every text edit marks the data binder dirty and recomputes permissions, so a dirty screen goes
' modal: menus, other windows and the Details tab are locked, and only save and cancel stay
' usable. RefreshState turns the record's presence and confirmation into read-only or hidden
' controls. Handlers with error trapping send failures to SetAbortAndClose and then escalate any
' pending abort to the main form.
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.CommandsAndMenuItems
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main.App
Imports QUAVIRA.Common.Token
Imports QUAVIRA.Common.Structures

Namespace TillReconciliation.Details
	''' <summary>
	''' Keeps no screen data of its own. Everything is read and written through the configuration
	''' passed to the constructor, and the class only remembers the last computed State and the last
	''' modal flag it applied.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Set once in the constructor. It is the single route to the screen's fields, data binder,
		''' custom methods, active control and abort flags, so every method depends on it being
		''' non-null.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Returns the State built by the most recent RefreshState call. Before the first call it
		''' holds the default value for State.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property
		Private _currentState As State


		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region " Config "

		''' <summary>
		''' Any tab switch reloads the screen through the configuration's Refresh, with no check of
		''' the dirty flag here.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

#End Region

#Region " ButtonClick "


		''' <summary>
		''' Calls ConfirmTillReconciliation through the configuration's BusinessLogic reference and
		''' discards its Boolean result. No error trapping exists here, so exceptions from the
		''' confirm call reach the caller.
		''' </summary>
		Public Sub ConfirmTillReconciliationButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.BusinessLogic.ConfirmTillReconciliation()
			End With
		End Sub

#End Region

#Region " Form "

		''' <summary>
		''' F7 and F8 move focus from the active control, passing False and True respectively to
		''' SelectNextControl. F12 and F11 only focus the save or cancel button. Alt+S and Alt+C
		''' also run the matching click handler, but only on the Main tab and only when that button
		''' currently has full access.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf (e.KeyCode = Keys.F12) Then
						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainSaveButton.Select()
						End If
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainSaveButton.Select()
							' Sender and event args are Nothing. MainSaveButton_Click checks the
							' save permission again itself before doing anything.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf (e.KeyCode = Keys.F11) Then
						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainCancelButton.Select()
						End If
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException brings its own error type, parameter text and user
				' message. Any other exception is passed as the exception object with a fixed
				' error type.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				' Runs even when nothing was thrown, so an abort flagged earlier by other screen
				' code is also escalated here.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

#End Region

#Region " TextChanged "

		''' <summary>
		''' The nine TextChanged handlers are identical. Each keystroke sets the dirty flag and then
		''' recomputes permissions, which switches the screen into its modal state on the first
		''' edit.
		''' </summary>
		Public Sub CardsActualBalanceTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Must be set before the permission refresh, because
					' Main_RefreshControlPermissions reads IsDirty to decide modal mode.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Same dirty-then-refresh sequence as the cards box, so save becomes usable only once
		''' Main_IsValid passes.
		''' </summary>
		Public Sub CashActualBalanceTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Editing the banked amount can enable save, because this box is one of the two that
		''' Main_IsValid requires.
		''' </summary>
		Public Sub CashBankedTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashFromSafeTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashSpentTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashToSafeTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub ChequesActualBalanceTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub ChequesBankedTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Notes edits also make the screen modal, even though notes take no part in the balance
		''' calculation.
		''' </summary>
		Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

#End Region

#Region " Validated "

		''' <summary>
		''' The Validated handlers recalculate balances only if the box's text differs from its
		''' remembered previous text. CalculateCashBalances gets the sender, so one routine serves
		''' all eight amount boxes. The result is stored in the shared CustomMethodResult.
		''' </summary>
		Public Sub CardsActualBalanceTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CardsActualBalanceTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							' Turning an error result into an exception routes it to the catch
							' below, which ends in SetAbortAndClose.
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						' Resetting the previous text stops a later focus change without edits
						' from recalculating again. If the throw above fires, this line is
						' skipped, so the text still counts as changed.
						.CardsActualBalanceTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Same pattern as the cards box, applied to the cash actual balance.
		''' </summary>
		Public Sub CashActualBalanceTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CashActualBalanceTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.CashActualBalanceTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashBankedTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CashBankedTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.CashBankedTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashFromSafeTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CashFromSafeTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.CashFromSafeTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashSpentTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CashSpentTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.CashSpentTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub CashToSafeTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .CashToSafeTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.CashToSafeTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		Public Sub ChequesActualBalanceTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .ChequesActualBalanceTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.ChequesActualBalanceTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Same pattern for cheques banked, the last of the eight amount boxes.
		''' </summary>
		Public Sub ChequesBankedTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .ChequesBankedTextBox.HasTextChanged Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then
							Throw New ScreenDataException(_cfg.CustomMethodResult)
						ElseIf _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						.ChequesBankedTextBox.ResetPrevText()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region " RefreshControlPermissions "


		''' <summary>
		''' The modal state last pushed to the shell, starting False. It is compared with IsDirty so
		''' that menus, tabs and buttons are only reconfigured when the state actually flips.
		''' </summary>
		Private modal As Boolean


		''' <summary>
		''' Derives modal mode from IsDirty. Example: on the first edit IsDirty is True and modal is
		''' False. The shell becomes modal, menus and the Details tab go read-only, and delete and
		''' confirm are hidden. Save becomes full access only if both required cash boxes have
		''' values. Cancel stays visible while the screen is dirty or the record is new.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			With _cfg.Fields

				Dim isModalBefore = _cfg.DataBinder.IsDirty
				Dim saveIsEnabled = True
				Dim findType As PermissionType
				Dim modalType As PermissionType

				' A failed validity check keeps save hidden even in modal mode.
				If Not Main_IsValid() Then
					saveIsEnabled = False
				End If

				' Without this guard every keystroke would reapply the same menu, window and tab
				' permissions.
				If isModalBefore <> modal Then
					modal = isModalBefore

					' Sets IsModal on the shell's main form to match the dirty flag.
					CloudStreet.WinForms.Base.App.MainForm.IsModal = isModalBefore
					If isModalBefore Then
						findType = PermissionType.ReadOnly		 'Find permissions are same as save permissions during a modal state	
						modalType = PermissionType.Hidden
					Else
						findType = PermissionType.FullAccess
						modalType = PermissionType.FullAccess
					End If

					'Disable/Enable Left Menu, Top Menu
					CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(findType)
					CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = findType
					CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = findType
					' Excluding Main keeps the tab being edited usable while every other tab gets
					' the find permission.
					SetScreenTabModalPermissionType("Main", findType)
					.DeleteButton.ControlPermissions.ModalPermissionType = modalType
					.ConfirmTillReconciliationButton.ControlPermissions.ModalPermissionType = modalType

				End If
				' Save is offered only while there are unsaved edits that pass Main_IsValid.
				If isModalBefore AndAlso saveIsEnabled Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If
				' For a record with no ID, cancel stays visible even when nothing is dirty,
				' because CancelButton_Click is then the way to close the unsaved screen.
				If isModalBefore OrElse .TillReconciliationID Is Nothing Then
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
				Else
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If


			End With


		End Sub

		''' <summary>
		''' Applies the permission type to every tab except the one named. A name other than "Main"
		''' or "Details" therefore affects both tabs.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
			With _cfg.Fields

				If excludeScreenTab <> "Main" Then
					.MainTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "Details" Then
					.DetailsTab.ControlPermissions.ModalPermissionType = permissionType
				End If

			End With
		End Sub

		''' <summary>
		''' Only the cash actual balance and cash banked values are required. A Nothing value in
		''' either keeps save hidden, and all other boxes may be empty.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				' Put here any checks that need to done before deciding the save button can be enabled
				' For instance you may need to check fixed length fields if there value is valid or not

				If .CashActualBalanceTextBox.Value Is Nothing Then
					Return False
				ElseIf .CashBankedTextBox.Value Is Nothing Then
					Return False
				End If

				Return True
			End With

		End Function

		''' <summary>
		''' Builds the State from three flags, in this order: the ID is Nothing (a new record), the
		''' ID is present, and a confirming user is set.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields
				Return New State(.TillReconciliationID Is Nothing, Not .TillReconciliationID Is Nothing, Not .ConfirmedByUID Is Nothing)
			End With

		End Function

		''' <summary>
		''' Works in three phases: reset every tab's and control's permission state, set state-based
		''' restrictions, then apply them. Resetting first means a restriction from an earlier
		''' state, such as read-only after confirmation, does not carry over to the next one.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields

					_currentState = GetState()

					' Reset permissions for tabs  -  only the selected tab or tabs likely to be selected by the user at the moment needs resetting

					.MainTab.ControlPermissions.ResetState()
					.DetailsTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .DetailsTab.Name Then
						.DetailsTab.ControlPermissions.ResetState()
					End If
					' Reset permissions for all Controls

					.CardsActualBalanceTextBox.ControlPermissions.ResetState()
					.CashActualBalanceTextBox.ControlPermissions.ResetState()
					.CashBankedTextBox.ControlPermissions.ResetState()
					.CashFromSafeTextBox.ControlPermissions.ResetState()
					.CashSpentTextBox.ControlPermissions.ResetState()
					.CashToSafeTextBox.ControlPermissions.ResetState()
					.ChequesActualBalanceTextBox.ControlPermissions.ResetState()
					.ChequesBankedTextBox.ControlPermissions.ResetState()
					.NotesTextBox.ControlPermissions.ResetState()
					.DeleteButton.ControlPermissions.ResetState()
					.ConfirmTillReconciliationButton.ControlPermissions.ResetState()


					' A confirmed record makes all nine input boxes read-only.
					If _currentState.HasConfirmedByUID Then
						.CardsActualBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.CashActualBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.CashBankedTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.CashFromSafeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.CashSpentTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.CashToSafeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.ChequesActualBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.ChequesBankedTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasConfirmedByUID Then
						.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					' A new record has no details yet, so the Details tab is hidden. If the user
					' was on it, the tabs fall back to the default tab.
					If _currentState.Add Then

						.DetailsTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

						If .Tabs.SelectedTab = .DetailsTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
					End If
					' Delete and confirm are hidden for new records and for confirmed ones.
					' Example: with an ID and no confirming user, neither condition holds and both
					' buttons keep their reset permission.
					If _currentState.Add Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
					End If
					If _currentState.HasConfirmedByUID Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
					End If
					If _currentState.Add Then
						.ConfirmTillReconciliationButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
					End If
					If _currentState.HasConfirmedByUID Then
						.ConfirmTillReconciliationButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
					End If

					' modify command permissions base on state
					.CardsActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
					.CashActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
					.CashBankedTextBox.ControlPermissions.ApplyPermissionType()
					.CashFromSafeTextBox.ControlPermissions.ApplyPermissionType()
					.CashSpentTextBox.ControlPermissions.ApplyPermissionType()
					.CashToSafeTextBox.ControlPermissions.ApplyPermissionType()
					.ChequesActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
					.ChequesBankedTextBox.ControlPermissions.ApplyPermissionType()
					.NotesTextBox.ControlPermissions.ApplyPermissionType()
					.DeleteButton.ControlPermissions.ApplyPermissionType()
					.ConfirmTillReconciliationButton.ControlPermissions.ApplyPermissionType()


					' Modify all Tab permissions based on the selected tab state
					.MainTab.ControlPermissions.ApplyPermissionType()
					.DetailsTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .DetailsTab.Name Then
						.DetailsTab.ControlPermissions.ApplyPermissionType()
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region " Save "


		''' <summary>
		''' Does nothing unless the save button has full access, which also covers the Alt+S path.
		''' Main_PreSave can cancel silently. Main_PostSave is called whether or not Main_Save
		''' succeeded, and receives that result. A PostSave exception is logged and skips the
		''' refresh.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim ReturnCode1 As Boolean = True
			Dim ReturnCode2 As Boolean = True
			Dim savedOK = False

			With _cfg.Fields

				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.FullAccess Then
					Exit Sub
				End If

				' A False return from Main_PreSave stops the save before anything is written.
				If Not _cfg.DataBinder.Main_PreSave() Then
					Exit Sub
				End If

				ReturnCode1 = _cfg.DataBinder.Main_Save()

				If ReturnCode1 Then
					savedOK = True
				End If

				Try
					' The custom post-save routine gets the save outcome, so it can react to
					' failures as well as to successes.
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, ReturnCode1)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If

				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					Exit Sub
				End Try

				' Reloads the screen only after a successful save, so a failed save leaves the
				' user's edits on screen.
				If ReturnCode1 And ReturnCode2 Then
					_cfg.Refresh()
				End If

			End With

		End Sub

#End Region

#Region " CancelDelete "

		''' <summary>
		''' For a record with no ID, clearing the dirty flag and refreshing permissions first
		''' releases the modal lock on the menus before the screen closes. For an existing record,
		''' the screen reloads through Refresh instead.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields

				If .TillReconciliationID Is Nothing Then
					'closes the form
					_cfg.DataBinder.IsDirty = False
					' Must follow the IsDirty reset, so that the modal flag flips back and menus
					' regain full access before CloseScreen.
					Main_RefreshControlPermissions(UserInteractionType.CancelSave)
					CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)

				Else
					_cfg.Refresh()
				End If
			End With
		End Sub

		''' <summary>
		''' Deletes only after the user answers Yes. The screen closes only when Delete reports
		''' success; otherwise it stays open as it was.
		''' </summary>
		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields


				If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
					Dim ReturnCode1 As Boolean = False

					ReturnCode1 = _cfg.DataBinder.Delete()

					If ReturnCode1 Then
						CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
					End If
				End If

			End With
		End Sub

#End Region

		''' <summary>
		''' Asks the user to confirm, then runs the confirm procedure for the current
		''' TillReconciliationID. On failure it returns False with the screen still open. On success
		''' it closes the screen and returns True.
		''' </summary>
		Friend Function ConfirmTillReconciliation() As Boolean
			With _cfg.Fields
				Dim selectConfirmationText = "Are you sure you want to confirm this Till Reconciliation record?"

				If Not String.IsNullOrEmpty(selectConfirmationText) Then
					' Answering No returns False before anything is sent to the data layer.
					If MessageBoxHelper.ShowYesNo(selectConfirmationText, False) = DialogResult.No Then
						Return False
					End If
				End If

				Dim selectReply As ProcResult
				Dim returnCode1 As Boolean = True

				selectReply = RENNONOR.DataLayer.TillReconciliation_Confirm.Execute(.TillReconciliationID)

				If Not selectReply.Success Then
					returnCode1 = False
					' Only non-validation failures are logged. Validation failures are just shown
					' to the user in the message below.
					If selectReply.IsNotValidation Then
						MainForm.LogScreenProcResultError(selectReply)
					End If
					MessageBoxHelper.ShowOK(selectReply.UserErrorMessage(Nothing, Nothing), False)
					Return False
				End If


				If returnCode1 Then
					My.Forms.MainForm.CloseScreen(_cfg)
				End If

				Return returnCode1

			End With

		End Function

	End Class

End Namespace
