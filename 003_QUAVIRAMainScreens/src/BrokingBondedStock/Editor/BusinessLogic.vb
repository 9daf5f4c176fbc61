' Runs an editor dialog for a broking bonded stock record: it reacts to field changes, key presses
' and button clicks, and decides which controls are enabled, read-only or disabled. Every handler
' works through the Configuration passed to the constructor, reading and writing its Fields,
' DataBinder, CustomMethods and dialog form. Each value change marks the DataBinder dirty and
' reruns Main_RefreshControlPermissions, which enables Save only when the form is dirty and
' Main_IsValid passes. Changes to client, location, product or rotation number also rebuild the
' State through RefreshState. Saving runs PreSave, Save, then Main_PostSave, and most handlers
' turn exceptions into SetAbortAndClose followed by a critical screen error.
Option Explicit On
Option Infer On

Imports CloudStreet.WinForms.Assists.Extensions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.Reporting.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.SalesOrderLine_RotationNo.Selector
Imports QUAVIRA.Main.Screens.Client.Selector

Namespace BrokingBondedStock.Editor
	Public Class BusinessLogic

#Region "Private Members"

		''' <summary>
		''' Screen configuration shared by every member here; it holds the Fields, DataBinder,
		''' CustomMethods, dialog form and abort flags that all handlers read and write.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Properties"

		''' <summary>
		''' Last State built by RefreshState; it stays unset until RefreshState has run at least
		''' once.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return Me._currentState
			End Get
		End Property

		Private _currentState As State

#End Region

#Region "Constructors"

		'///////////////////////////////////////////////////////////////////////////////
		'// Constructors
		'///////////////////////////////////////////////////////////////////////////////
		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

#End Region

#Region "Event Handlers"

		Public Sub MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' Passes the current client, location, product and sales order line to the
				' rotation number selector so it can filter what it offers.
				Dim res As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrderLine_RotationNo.Selector.Configuration), New SalesOrderLine_RotationNo.Selector.SpawnParameters With
													   {.Main_ClientID = Me._cfg.Fields.ClientID,
													   .Main_LocationID = Me._cfg.Fields.LocationIDComboBox.SelectedValue,
													   .Main_ProductID = Me._cfg.Fields.ProductIDComboBox.SelectedValue,
													   .SalesOrderLineID = Me._cfg.Fields.SalesOrderLineID
													   })

				If res.Result = DialogResult.Cancel Then
					' User cancelled dialog
				Else
					Try
						' The selector's returned Fields are handed to the custom post-navigation
						' method, which decides what to copy back; any message it returns is shown
						' to the user.
						Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON_PostNav(sender, e, DirectCast(res.Fields, SalesOrderLine_RotationNo.Selector.Fields))
						If Me._cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
						End If
					Catch ex As Exception
						' Unlike the bound field handlers, a failure here is only logged and the
						' screen stays open.
						MainForm.LogCustomMethodException(ex)
						Return
					End Try
				End If
			End With
		End Sub

#End Region

#Region "Custom Methods"

		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
				With Me._cfg
					' F7 and F8 move focus backwards and forwards from the active control; F12 and
					' F11 only highlight Save and Cancel without running them.
					If (e.KeyCode = System.Windows.Forms.Keys.F7) Then		' Previous field
						Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)

					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F8) Then	' Next field
						Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)

					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F12) Then ' Save
						Me._cfg.Fields.MainSaveButton.Highlight()

					ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.S) Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F11) Then ' Cancel
						Me._cfg.Fields.MainCancelButton.Highlight()

					ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
						' Alt+C cancels only when the Cancel button is enabled; the button is
						' selected first so focus leaves the field being edited.
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch scrEx As ScreenDataException
				' A ScreenDataException carries its own error type and messages into the abort;
				' any other exception is recorded with code 19 and the exception itself.
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				' Runs after either catch, so any failure that set the abort flag ends in a
				' critical screen error.
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub ClientIDSelectorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' New records (no BrokingBondedStockID yet) open the client selector with
				' Main_IsActive True; existing records pass False. No client is preselected.
				Dim res As ScreenResult = MainForm.OpenDialog(GetType(Client.Selector.Configuration),
															  New Client.Selector.SpawnParameters With {
																.Main_IsActive = Not Me._cfg.Fields.BrokingBondedStockID.HasValue,
																.ClientID = Nothing
															  })

				If res.Result = DialogResult.Cancel Then
					' User cancelled dialog
				Else
					' Kept so the change handler can be called once, and only if the client really
					' changed.
					Dim oldValue As System.Nullable(Of Integer) = .ClientID

					' Both assignments run with WFSV.IsSuppressEvents set to True, and
					' ClientIDSelector_TextChanged is called explicitly below instead.
					WFSV.IsSuppressEvents = True
					.ClientID = DirectCast(res.Fields, Client.Selector.Fields).ClientID
					.ClientIDSelector.Value = DirectCast(res.Fields, Client.Selector.Fields).ClientName
					WFSV.IsSuppressEvents = False
					' A plain <> on two nullables gives Nothing when either side is Nothing, which
					' If treats as False, so the extra clauses catch a change to or from no
					' client. Example: old Nothing, new 5 gives Nothing OrElse True, so the
					' handler runs; old 5, new 5 gives False and it does not.
					If oldValue <> .ClientID OrElse (Not oldValue.HasValue AndAlso .ClientID.HasValue) OrElse (oldValue.HasValue AndAlso Not .ClientID.HasValue) Then Me._cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)

				End If
			End With
		End Sub

#End Region

#Region "Bound Field Event Handlers"

		''' <summary>
		''' Every plain bound field handler follows this pattern: mark the form dirty, then
		''' recompute Save, Cancel and Delete permissions.
		''' </summary>
		Public Sub BatchSizeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' Changing the client also rebuilds the State, since the rotation number button depends on
		''' client, location and product, and asks the custom method to clear values that depend on
		''' the sales order line.
		''' </summary>
		Public Sub ClientIDSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

					' Update State
					Me.RefreshState()

					' Call Custom Clear Dependancies Method
					Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrderLineID_ClearDependencies(sender, e)
					' A custom result flagged as a screen data exception is rethrown so the catch
					' below turns it into an abort and close.
					If Me._cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(Me._cfg.CustomMethodResult)
					If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub CommissionExcVATTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub ItemPriceExcVATTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub ItemQtyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' Same sequence as the client change: dirty, permissions, state, then clearing of
		''' dependent values.
		''' </summary>
		Public Sub LocationIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

					' Update State
					Me.RefreshState()

					' Call Custom Clear Dependancies Method
					Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrderLineID_ClearDependencies(sender, e)
					If Me._cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(Me._cfg.CustomMethodResult)
					If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' Same sequence as the client and location changes, because the product is also an input
		''' to the rotation number selector and to the State.
		''' </summary>
		Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

					' Update State
					Me.RefreshState()

					' Call Custom Clear Dependancies Method
					Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrderLineID_ClearDependencies(sender, e)
					If Me._cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(Me._cfg.CustomMethodResult)
					If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub RotationNoTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' 46846
					If (.RotationNoTextBox.Value Is Nothing) Then .BatchSizeTextBox.Value = Nothing
					If (.RotationNoTextBox.Value IsNot Nothing) Then .BatchSizeTextBox.Value = Nothing

					' Set the Form Dirty
					Me._cfg.DataBinder.IsDirty = True

					' Refresh Control Permissions
					Main_RefreshControlPermissions(UserInteractionType.ControlValueChangedTextChanged)

					' Update State
					Me.RefreshState()

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' After the rotation number passes validation, its previous text is reset so a later
		''' change is detected from the value just accepted.
		''' </summary>
		Public Sub RotationNoTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' Reset RotationNo PrevText after validation
					If (.RotationNoTextBox.HasTextChanged) Then .RotationNoTextBox.ResetPrevText()

				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

#End Region

#Region "Permissions"

		' Permissions are set per section
		' General
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			' The two modal permission locals are set only when the dirty state flips; the button
			' permissions below are computed directly from the current dirty and valid flags.
			Dim modalPTSave As PermissionType
			Dim modalPTCancel As PermissionType

			With Me._cfg.Fields
				Dim newDirtyState As Boolean = Me._cfg.DataBinder.IsDirty
				Dim newValidateState As Boolean = True

				' A Static local in an instance method keeps its value for this instance between
				' calls, holding the dirty state seen on the previous call.
				Static isDirty As Boolean

				' Is Valid ?
				If Me.Main_IsValid = False Then newValidateState = False

				' State has changed, update received saved permission values
				If newDirtyState <> isDirty Then
					isDirty = newDirtyState
					If newDirtyState = False Then
						modalPTSave = PermissionType.Enabled
						modalPTCancel = PermissionType.Enabled
					Else
						modalPTSave = PermissionType.ReadOnly
						modalPTCancel = PermissionType.StaticDisabled
					End If
				End If

				' Save
				If (newDirtyState) AndAlso (newValidateState) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.StaticDisabled
				End If

				' Cancel
				If newDirtyState = False Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

				' Delete
				If (Not .BrokingBondedStockID Is Nothing) Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.StaticDisabled
				End If

			End With
		End Sub

		''' <summary>
		''' Returns False at the first empty required value; all seven checks must pass for True,
		''' and Main_RefreshControlPermissions uses this to gate Save.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With Me._cfg.Fields
				If (.BatchSizeTextBox.Value Is Nothing) Then Return False
				If (.ClientID Is Nothing) Then Return False
				If (.CommissionExcVATTextBox.Value Is Nothing) Then Return False
				If (.ItemPriceExcVATTextBox.Value Is Nothing) Then Return False
				If (.ItemQtyTextBox.Value Is Nothing) Then Return False
				If (.LocationIDComboBox.SelectedValue Is Nothing) Then Return False
				If (.ProductIDComboBox.SelectedValue Is Nothing) Then Return False

				Return True
			End With
		End Function

#End Region

#Region "State"

		' The State is an immutable structure that uses governance to determine screen behaviour
		' Internal Members and Controls read and change state on this method

		Protected Function GetState() As State

			With Me._cfg.Fields
				' Arguments are positional, so reordering them changes which condition each State
				' member reflects. They are: no record ID, has record ID, no sales order line,
				' rotation number present, has sales order line, and whether any of client,
				' location or product is missing.
				Return New State(Not .BrokingBondedStockID.HasValue,
					.BrokingBondedStockID.HasValue,
					Not .SalesOrderLineID.HasValue,
					Not .RotationNoTextBox.Value Is Nothing,
					.SalesOrderLineID.HasValue,
					.ClientID.HasValue = False OrElse .LocationIDComboBox.SelectedValue.HasValue = False OrElse .ProductIDComboBox.SelectedValue.HasValue = False)
			End With

		End Function

		' Fields that use state should call this method so that we have a central place to govern state
		Public Sub RefreshState()
			' Clients call this after a change; it rebuilds the State from the current Fields and
			' reapplies state permissions to the affected controls.
			Try
				With Me._cfg.Fields
					' Get State
					Me._currentState = Me.GetState()

					' Clear ControlPermission Overrides for all controls that are affected in the state
					.MainSaveButton.ControlPermissions.ResetState()
					' Overrides are reset before new ones are set so a condition that no longer
					' holds does not leave an old read-only or disabled state in place.
					.MainDeleteButton.ControlPermissions.ResetState()
					.BatchSizeTextBox.ControlPermissions.ResetState()
					.RotationNoTextBox.ControlPermissions.ResetState()
					.Main_EditSalesOrderLine_RotationNoButton.ControlPermissions.ResetState()

					' Set States
					If Me._currentState.HasRotationNo Then _
						.BatchSizeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The rotation number box is set read-only under both sales order line
					' conditions below.
					If Me._currentState.HasNoSalesOrderLineID Then _
						.RotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If Me._currentState.HasSalesOrderLineID Then
						' 46846
						.RotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' The rotation number selector button needs a client, location and product to
					' search with, so it is disabled while any of them is missing.
					If Me._currentState.NoClientIDOrLocationIDOrProductID Then
						.Main_EditSalesOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = PermissionType.StaticDisabled
					End If

					' Apply Control Permissions
					.BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
					.RotationNoTextBox.ControlPermissions.ApplyPermissionType()
					.Main_EditSalesOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()

					' Save and Delete get no state override here, so applying them uses the
					' permissions set by Main_RefreshControlPermissions.
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch scrEx As ScreenDataException
				Me._cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

#End Region

#Region "Action Event Handlers"

		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim result As Boolean = True
			Dim execSave As Boolean = True
			Dim postSave As Boolean = False
			With Me._cfg.Fields
				' Guards the keyboard path too: Save does nothing unless its button is enabled,
				' and PreSave can veto the save by returning False.
				If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then Return
				If Not Me._cfg.DataBinder.Main_PreSave() Then Return

				' Perform Save
				result = Me._cfg.DataBinder.Main_Save()
				If result Then postSave = True

				' Update Controls
				If result And execSave Then
					' After a successful save the dialog either closes with OK, or, unless
					' reset-on-save is set, reloads the record by putting the ID now in Fields
					' into the spawn parameters and refreshing with IsInitialised cleared.
					If Me._cfg.IsCloseOnSave Then
						Me._cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not Me._cfg.IsResetOnSave Then
						Me._cfg.IsInitialised = False
						Me._cfg.SpawnParameters.BrokingBondedStockID = .BrokingBondedStockID
						Me._cfg.Refresh()
					End If
				End If

				' Post Save
				If postSave Then
					' Post-save work runs after the reload above, so it reads the Fields as
					' refreshed.
					Me._cfg.BusinessLogic.Main_PostSave()
				End If

				' With reset-on-save the screen refreshes without setting a record ID, after the
				' post-save step has run.
				If result And execSave AndAlso Me._cfg.IsResetOnSave Then
					Me._cfg.IsInitialised = False
					Me._cfg.Refresh()
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' Return DialogResult Cancel
			With Me._cfg.Fields
				' Closes the dialog with Cancel; no dirty check or confirmation is done here.
				Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub

		Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' Delete runs only after a Yes confirmation, and the dialog closes with OK only
				' when the DataBinder reports success; on failure it stays open.
				If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then
					Dim result As Boolean = False

					' Perform Delete
					result = Me._cfg.DataBinder.Delete()
					If result Then Me._cfg.DialogForm.DialogResult = DialogResult.OK

				End If
			End With
		End Sub

		Friend Function Main_PostSave() As Boolean
			With Me._cfg.Fields
				' 57304
				If Not .SalesOrderLineID.HasValue Then Return True

				Dim success As Boolean = True
				' Runs the RENNONOR BrokingBondedStock_CalcStockQty procedure for the linked sales
				' order line.
				Dim procResult As ProcResult = RENNONOR.DataLayer.BrokingBondedStock_CalcStockQty.Execute(.SalesOrderLineID)
				If Not procResult.Success Then
					success = False
					' Only non-validation failures are logged, but the user sees the error message
					' for any failure; the save itself is already committed at this point.
					If procResult.IsNotValidation Then
						' If Technical Error e.g. Database down, then log
						MainForm.LogScreenProcResultError(procResult)
					End If
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
				End If

				Return success

			End With
		End Function

#End Region

	End Class
End Namespace
