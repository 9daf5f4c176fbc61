' Handles the product price editor's keyboard shortcuts, fills display names when an ID field
' changes, validates input, and runs save, cancel and delete. It reads and writes controls through
' the shared Configuration's Fields and uses its DataBinder for dirty tracking, saving and
' deleting. The input and state handlers report failures through SetAbortAndClose, then show the
' main form's critical error in Finally if the abort flag is set. Main_RefreshControlPermissions
' enables Save only when data is dirty and valid, and enables Delete only once a ProductPriceID
' exists.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures


Namespace ProductPrice.Editor

	Public Class BusinessLogic

#Region " Properties "

		''' <summary>
		''' Shared screen configuration that supplies the fields, data binder, dialog form and
		''' abort-and-close mechanism used by every handler here.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Assigned only by RefreshState, from GetState.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

#End Region

#Region " Constructor "

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region " Methods - User Interaction "

		''' <summary>
		''' F7 moves focus back and F8 moves it forward through tab stops, wrapping at the ends. F12
		''' and F11 only highlight Save and Cancel. Alt+S and Alt+C run the save or cancel handler,
		''' but only when that button's current permission is Modify. Other keys are ignored.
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
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						Else
							' Do Nothing
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						Else
							' Do Nothing
						End If
					Else
						' Do Nothing
					End If
				End With
			Catch ex As ScreenDataException
				' Screen data errors keep their own error type and user message; any other
				' exception is reported as unhandled.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				' Runs on every exit path, so whenever the abort flag is set, the screen's
				' critical error handling is triggered.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Looks up the client type name for the entered ID and shows it beside the ID; an empty ID
		''' clears the name.
		''' </summary>
		Public Sub ClientTypeID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .ClientTypeID.HasValue Then .ClientTypeNameTextBox.Value = RENNONOR.DataLayer.ClientType.Get(.ClientTypeID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME, True) Else .ClientTypeNameTextBox.Value = Nothing
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub ProductID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' The product name goes into the ProductFullName field directly, not into a
					' text box value.
					If .ProductID.HasValue Then .ProductFullName = RENNONOR.DataLayer.Product.Get(.ProductID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTFULLNAME, True) Else .ProductFullName = Nothing
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub StockTypeID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' StockType.Get takes several flags; all are passed False here, with the ID in
					' the fourth position.
					If .StockTypeID.HasValue Then .StockTypeNameTextBox.Value = RENNONOR.DataLayer.StockType.Get(False, False, False, .StockTypeID, False, False).GetSingleValue(Of String)(StockType.Fields.STOCKTYPENAME, True) Else .StockTypeNameTextBox.Value = Nothing
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Any edit of the price marks the binder dirty and recomputes the buttons, so Save becomes
		''' usable once all required values are present.
		''' </summary>
		Public Sub ItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Edit)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region " Methods - Control State "

		''' <summary>
		''' Dirty value from the previous Main_RefreshControlPermissions call, used to detect when
		''' the dirty flag flips.
		''' </summary>
		Private _isDirty As Boolean

		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				' Dirty state comes from the DataBinder, which the price handler and data loading
				' set.
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True

				If Not Main_IsValid() Then isValid = False

				Dim mainPermissionType As PermissionType
				Dim cancelCaptionPermissionType As PermissionType

				If isDirty <> _isDirty Then
					_isDirty = isDirty
					If isDirty Then
						mainPermissionType = PermissionType.Add
						cancelCaptionPermissionType = PermissionType.Enquiry
					Else
						mainPermissionType = PermissionType.Modify
						cancelCaptionPermissionType = PermissionType.Modify
					End If
				End If

				' Example: dirty with client type, product, stock type and price all set gives
				' Save Modify; dirty without a price gives Enquiry, so Save cannot run.
				If isDirty AndAlso isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enquiry
				End If

				' While edits are pending, the cancel button reads "&Cancel"; otherwise its
				' caption is reset.
				If Not isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				' Cancel stays usable in every state.
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modify

				' Delete is possible only for a record that already has an ID.
				If .ProductPriceID.HasValue Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enquiry
				End If
			End With
		End Sub

		''' <summary>
		''' All three IDs and the price must be present before Save can become Modify.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .ClientTypeID.HasValue Then Return False
				If Not .ProductID.HasValue Then Return False
				If Not .StockTypeID.HasValue Then Return False
				If .ItemPriceTextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function

		''' <summary>
		''' Add when no ProductPriceID exists and Edit otherwise, so exactly one flag is true.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Add:=Not .ProductPriceID.HasValue, Edit:=.ProductPriceID.HasValue)
			End With
		End Function

		''' <summary>
		''' Called from Configuration.Refresh after Main_RefreshControlPermissions has set the modal
		''' permission types that ApplyPermissionType then applies.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Reset before calling ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()

					' State dependent configuration
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ErrorTypeEnum.UnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region " Methods - Save "

		''' <summary>
		''' Leaves at once unless Save has Modify permission and Main_PreSave succeeds. With the
		''' default IsCloseOnSave, a successful save closes the dialog with OK.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim isSaveOk As Boolean = True
			Dim isErrorFree As Boolean = True
			Dim isSkipAuditLog As Boolean = False

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Modify Then Exit Sub
				If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

				isSaveOk = _cfg.DataBinder.Main_Save()

				If isSaveOk Then isSkipAuditLog = True

				If isSaveOk And isErrorFree Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.ProductPriceID = .ProductPriceID
						_cfg.Refresh()
					End If
				End If

				' Reset mode reinitialises the screen without carrying the saved ID over.
				If isSaveOk And isErrorFree AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End With
		End Sub

		''' <summary>
		''' Setting DialogResult on a modal dialog form closes it.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Reset dialog result to Cancel
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub


		''' <summary>
		''' Asks for confirmation first. The dialog closes with OK only after a successful delete;
		''' after No or a failed delete it stays open.
		''' </summary>
		Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Dim result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")
				If result = DialogResult.Yes Then
					Dim isOk As Boolean = False
					isOk = _cfg.DataBinder.Delete()
					If isOk Then _cfg.DialogForm.DialogResult = DialogResult.OK
				End If
			End With
		End Sub


#End Region

	End Class
End Namespace
