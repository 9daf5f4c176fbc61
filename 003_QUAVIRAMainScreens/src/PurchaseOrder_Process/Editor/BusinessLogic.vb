' Drives the purchase-order editor screen. It reacts to keyboard shortcuts, field edits and the
' save and cancel buttons, and keeps control permissions in step with unsaved changes and with the
' order's confirmation and in-bond state. Every field-change handler marks the data binder dirty
' and calls Main_RefreshControlPermissions, which enables save and relabels cancel. The confirm
' checkbox also calls RefreshState, which rebuilds a State from the fields and layers read-only
' rules onto the affected controls. Most handlers send failures through SetAbortAndClose, and once
' the abort flag is set they pass the screen to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrder_Process.Editor

	Public Class BusinessLogic

		'CLASS VARIABLES
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Field-derived state snapshot; only RefreshState assigns it, so it keeps its default
		''' value until that runs.
		''' </summary>
		Private _currentState As State


		'INTERNAL PROPERTIES
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property


		'CONSTRUCTOR
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub


		'PUBLIC SUBROUTINES
		Public Sub KeyDown(e As KeyEventArgs)
			' Each key check returns as soon as it matches, so only the first matching shortcut
			' acts.
			Try
				With _cfg

					If e.KeyCode = Keys.F7 Then
						' F7 and F8 differ only in the Boolean passed to SelectNextControl, both
						' starting from the screen's active control.
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
						Exit Sub
					End If

					If e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
						Exit Sub
					End If

					If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
					' The = comparison binds tighter than And, so this reads as Alt held together
					' with S. The nested single-line If makes the select, the save call and Exit
					' Sub all depend on the save button having Write permission; otherwise the key
					' falls through. F12 only highlights the button.
					If e.Alt And e.KeyCode = Keys.S Then If (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write) Then _cfg.Fields.MainSaveButton.Select() : _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing) : Exit Sub

					If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
					' Same pattern for Alt+C, which runs the cancel handler and matches the
					' &Cancel caption shown while the form is dirty.
					If e.Alt And e.KeyCode = Keys.C Then If (_cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write) Then _cfg.Fields.MainCancelButton.Select() : _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing) : Exit Sub

				End With

			Catch exception As Common.Structures.ScreenDataException
				' A ScreenDataException passes on its own error type, parameter text and user
				' message, while any other exception is reported as a generic Exception.
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				' Finally also runs after the early Exit Sub returns, so a pending abort flag
				' always reaches ScreenCriticalError.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub DutyOnlySupplierIDSelectorButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields

				' Opens the supplier selector with no preselected supplier and Main_IsActive set
				' to True.
				Dim dr = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing, .Main_IsActive = True})

				If (dr.Result <> DialogResult.Cancel) Then

					Dim oldSupplierID As Integer? = .DutyOnlySupplierID

					' Events are suppressed while both the ID and the displayed name are written,
					' so the selector's own TextChanged does not fire mid-update. The handler is
					' then called once, explicitly, below if the ID changed.
					WFSV.IsSuppressEvents = True
					.DutyOnlySupplierID = DirectCast(dr.Fields, Supplier.Selector.Fields).SupplierID
					.DutyOnlySupplierIDSelector.Value = DirectCast(dr.Fields, Supplier.Selector.Fields).SupplierName
					WFSV.IsSuppressEvents = False

					' The <> operator on two Integer? values yields Nothing when either one is
					' Nothing, and If treats that as False, so the next two clauses catch a change
					' to or from Nothing. Example: old Nothing and new 5 gives Nothing, then the
					' second clause is True; old 5 and new 5 make all three False and nothing is
					' marked dirty.
					If (oldSupplierID <> .DutyOnlySupplierID) OrElse (oldSupplierID Is Nothing AndAlso .DutyOnlySupplierID IsNot Nothing) OrElse (oldSupplierID IsNot Nothing AndAlso .DutyOnlySupplierID Is Nothing) Then
						_cfg.BusinessLogic.DutyOnlySupplierIDSelector_TextChanged(sender, e)
					End If

				End If

			End With
		End Sub

		Public Sub PurchaseOrderID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					' The selection is cleared before any event suppression, whether
					' PurchaseOrderID was set or cleared.
					.CommTypeIDComboBox.SelectedValue = Nothing
					If (.PurchaseOrderID IsNot Nothing) Then
						.CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
						' Comm types are loaded per purchase order and kept in SCREENDATA; a
						' failed load throws a ScreenDataException, which the catch below turns
						' into an abort.
						SCREENDATA.CommTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.Get(.PurchaseOrderID)
						If (Not SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success) Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM)
						WFSV.IsSuppressEvents = True
						.CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPEID, Common.DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPENAME)
						WFSV.IsSuppressEvents = False
					Else
						' Without a purchase order the combo's dependency layer is read-only and
						' the combo is not reloaded.
						.CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Read
					End If

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub DutyOnlySupplierIDSelector_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					' Setting the dirty flag before the refresh is what lets
					' Main_RefreshControlPermissions unlock save and relabel cancel.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub IsConfirmCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
					' The confirm checkbox feeds GetState, so unlike the other change handlers
					' this one also recomputes the state-based permissions.
					RefreshState()

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub SendPurchaseOrderCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub CommTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		''' <summary>
		''' Sets the modal permission layer on the save and cancel buttons from the data binder's
		''' dirty flag alone.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields

				Dim modalChange As Boolean = _cfg.DataBinder.IsDirty
				Dim newInsert As Boolean = True
				Dim dirtyPermission As Security.PermissionType
				Dim editNewPermission As Security.PermissionType
				' A Static local in an instance method keeps its value between calls on this
				' instance, and it changes only when the dirty flag flips.
				Static s_DirtyOnLastPass As Boolean
				If (modalChange <> s_DirtyOnLastPass) Then
					s_DirtyOnLastPass = modalChange
					If modalChange Then
						dirtyPermission = Security.PermissionType.Read
						editNewPermission = Security.PermissionType.Locked
					Else
						dirtyPermission = Security.PermissionType.Write
						editNewPermission = Security.PermissionType.Write
					End If
				End If

				' newInsert is always True here, so save is writable exactly when the form is
				' dirty and locked otherwise.
				If (modalChange AndAlso newInsert) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Locked
				End If

				If Not (modalChange) Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If

				' Cancel stays writable whatever the dirty state is.
				.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write

			End With
		End Sub

		''' <summary>
		''' Builds a State from the current field values; its fourth flag decides whether the
		''' duty-only supplier controls become read-only.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields

				Dim newIsNew As Boolean = .PurchaseOrderID Is Nothing
				Dim newIsNotNew As Boolean = .PurchaseOrderID IsNot Nothing
				' ExactMatch reduces the nullable IsConfirmed to a plain Boolean comparison with
				' True.
				Dim newIsConfirmed As Boolean = Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmed, True)
				' When InBondDelivery is exactly False this is True outright; otherwise it takes
				' IsConfirmed as it is.
				Dim newIsNotInBondDeliveryOrIsConfirmed As Boolean? = If(Common.Helpers.GeneralHelpers.ExactMatch(.InBondDelivery, False), True, .IsConfirmed)
				' Example: InBondDelivery False gives True. With InBondDelivery True, IsConfirmed
				' False and StockTypeID 3, the first part is False and 3 <> 3 is False, so the
				' result rests on the checkbox: True when it is unchecked and False when it is
				' checked, which leaves the supplier editable.
				Return New State(newIsNew, newIsNotNew, newIsConfirmed, ((newIsNotInBondDeliveryOrIsConfirmed OrElse (.InBondDelivery AndAlso .StockTypeID <> 3)) Or (.InBondDelivery AndAlso Not .IsConfirmCheckBox.IsChecked)).Value)

			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields

					_currentState = GetState()
					' The state layer is reset first, so a Read value set on an earlier pass does
					' not linger once its condition clears. The save button is reset and reapplied
					' without getting a new state value.
					.MainSaveButton.ControlPermissions.ResetState()
					.DutyOnlySupplierIDSelector.ControlPermissions.ResetState()
					.DutyOnlySupplierIDSelector_Button.ControlPermissions.ResetState()
					.IsConfirmCheckBox.ControlPermissions.ResetState()

					If (_currentState.IsNotInBondDeliveryOrIsConfirmed) Then .DutyOnlySupplierIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Read
					If (_currentState.IsNotInBondDeliveryOrIsConfirmed) Then .DutyOnlySupplierIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Read
					If (_currentState.IsConfirmed) Then .IsConfirmCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read

					' ApplyPermissionType runs only after all state values are set, so each
					' control ends up with its combined permission.
					.DutyOnlySupplierIDSelector.ControlPermissions.ApplyPermissionType()
					.DutyOnlySupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
					.IsConfirmCheckBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

				End With

			Catch exception As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exception.ErrorType, exception.Message, Nothing, exception.ParameterText, exception.UserErrorMessage)

			Catch exception As Exception
				_cfg.SetAbortAndClose(ErrorTypes.Exception, , exception)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			' preCustomMethodSuccess never changes from True, so the outcome below depends only on
			' the custom method's result.
			Dim customMethodSuccess As Boolean = True
			Dim preCustomMethodSuccess As Boolean = True
			Dim postCustomMethodSuccess As Boolean = False

			With _cfg.Fields

				'ignore if not write
				If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Write) Then Exit Sub

				'exit if not validated
				If Not (_cfg.DataBinder.Main_PreSave) Then
					Exit Sub
				End If

				'perform custom method
				Try
					' Main_Save performs the save, and any message it returns is shown whether or
					' not it succeeded.
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					customMethodSuccess = _cfg.CustomMethodResult.Success
					If (customMethodSuccess) Then postCustomMethodSuccess = True
				Catch exception As Exception
					' An exception from the custom method is logged and ends the click without
					' closing or refreshing.
					MainForm.LogCustomMethodException(exception)
					Exit Sub
				End Try

				'handle result
				If (customMethodSuccess And preCustomMethodSuccess) Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not (_cfg.IsResetOnSave) Then
						'refresh
						_cfg.IsInitialised = False
						' Copying the current PurchaseOrderID into the spawn parameters makes the
						' refresh reload this order.
						_cfg.SpawnParameters.PurchaseOrderID = .PurchaseOrderID
						_cfg.Refresh()
					End If
				End If

				' This check is separate from the one above, so when both IsCloseOnSave and
				' IsResetOnSave are set, the dialog result becomes OK and the screen is still
				' reset.
				If (customMethodSuccess And preCustomMethodSuccess) AndAlso _cfg.IsResetOnSave Then
					'reset
					_cfg.IsInitialised = False
					' Unlike the refresh branch above, the spawn PurchaseOrderID is left as it
					' was.
					_cfg.Refresh()
				End If

			End With

		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Only sets the dialog result; nothing here checks for unsaved changes first.
				_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
			End With
		End Sub

	End Class

End Namespace
