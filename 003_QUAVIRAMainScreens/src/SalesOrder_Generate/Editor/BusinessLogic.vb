' Runs the sales-order generation editor: keyboard shortcuts, control value changes, validation,
' control permissions, save and post-save totals. Every handler works through the shared
' Configuration in _cfg, reading and writing its Fields, DataBinder and CustomMethods.
' Value-change handlers mark the binder dirty and then call Main_RefreshControlPermissions, which
' asks Main_IsValid whether the save button may be editable. Picking a client cascades into the
' two agency flags, and each flag change reloads the sale location list. A save runs the binder
' pre-save, the custom pre-save hook and the binder save, then Main_PostSave recalculates totals
' for the saved order.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Delegates
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Configurations
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Structures.ResultProperty

Namespace SalesOrder_Generate.Editor
Public Class BusinessLogic

	' --- CONSTRUCTOR --- '
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Assigned only in RefreshState, so it reflects the fields as they were at the last
	''' RefreshState call.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

	''' <summary>
	''' Keeps the configuration that every handler below reads and writes.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region " --- EVENT HANDLERS -------------------------------------------------------------------------------------- "

	''' <summary>
	''' Each recognised key ends in Return, so at most one shortcut acts per key press, and unlisted
	''' keys have no effect. Alt-S and Alt-C act only while the matching button's permission is
	''' Editable, so a shortcut cannot run a save or cancel the button itself would refuse.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		' Same error pattern as the handlers below: a ScreenDataException passes on its error type
		' and user message, and any other exception is recorded as a generic exception.
		Try
			' --- "_Cfg." removed for speed
			With _cfg
				' --- NEXT CONTROL
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Return
					' --- PREVIOUS CONTROL
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Return
					' --- HIGHLIGHT SAVE BUTTON ---
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
					Return
					' --- MAIN_SAVE via Alt-S
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' --- LETS MAKE SURE ITS AVAILABLE ---
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
						.Fields.MainSaveButton.Select()
						' Runs the same handler the save button uses, with Nothing for sender and
						' args, after focus has moved to the button.
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					Return
					' --- HIGHLIGHT CANCEL BUTTON ---
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
					Return
					' --- MAIN_CANCEL via Alt-C
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					' --- LETS MAKE SURE ITS AVAILABLE ---
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Return
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			' Runs even after an earlier handler set the abort flag, so any abort already recorded
			' raises the critical error here.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region


#Region " --- CONTROL EVENTS -------------------------------------------------------------------------------------- "

	''' <summary>
	''' Main_IsActive is passed True only for a new order with no SalesOrderID yet. The id and
	''' display name are written while events are suppressed, so assigning the selector text does
	''' not fire its own change handler; the cascade is then run at most once, explicitly, below.
	''' </summary>
	Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			Dim clientIDResult = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters _
					With {.Main_IsActive = Not _cfg.Fields.SalesOrderID.HasValue, _
						  .ClientID = Nothing}) ' does not like being pointed at a field 

			' Any result other than Cancel is treated as a confirmed pick whose Fields hold the
			' chosen client.
			If clientIDResult.Result <> DialogResult.Cancel Then
				' --- EVENT BEFORE OLD VALUE ASSIGNMENT
				Dim oldValue = .ClientID
				' --- SET SUPPRESS EVENTS
				Settings.WFSV.IsSuppressEvents = True
				' --- ASSIGN PROPERTY
				.ClientID = CType(clientIDResult.Fields, Screens.Client.Selector.Fields).ClientID
				' --- SET UI CONTROL
				.ClientIDSelector.Value = CType(clientIDResult.Fields, Screens.Client.Selector.Fields).ClientName
				' --- RESET SUPPRESS EVENTS
				Settings.WFSV.IsSuppressEvents = False
				' --- EVENT AFTER NEW VALUE ASSIGNMENT
				If oldValue <> .ClientID OrElse (oldValue Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (oldValue IsNot Nothing AndAlso .ClientID Is Nothing) Then
					' The two Is Nothing clauses are needed because <> between nullables yields
					' Nothing, which If treats as False, when either side is Nothing. Example: old
					' Nothing and new 7 passes only through the second clause; picking client 7
					' again when 7 was already set runs no cascade.
					_cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Recomputes both agency flags from the client, rebuilds the sale location list after each
	''' one, then marks dirty, refreshes permissions and runs the custom hook. A hook result flagged
	''' as a screen data exception is thrown to the catch below and aborts the screen; a hook
	''' message is only shown.
	''' </summary>
	Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
		' --- EVENTS CAN BE SPAWNED VIA CHAINED CALL, BE AWARE OF CHANGED PROPERTY VALUES AFTER RUNNING MODAL RULES
		Try
			With _cfg.Fields

				' --- DEPENDENT PREVIOUS COMPONENT ---
				If _cfg.Fields.ClientID.HasValue Then
					' Each flag comes from its own client search call, read from the single result
					' row.
					.IsNotWWAgency = DataLayer.Client_Search.Get(Nothing, _cfg.Fields.ClientID, Nothing, False, False, False, False, Nothing) _
														.GetSingleValue(Of Boolean)(Silos.Client_Search.Fields.ISNOTWWAGENCY, True)
				Else
					' With no client the flag is set to the Boolean default False, not Nothing, so
					' the agency handlers still see a value and load the location list with False
					' flags instead of hiding it.
					.IsNotWWAgency = CType(Nothing, Boolean)
				End If
				' At this point IsWWAgency still holds its previous value; the list is built again
				' once IsWWAgency is updated below.
				Me.IsNotWWAgency_TextChanged(sender, e)

				' --- DEPENDENT PREVIOUS COMPONENT ---
				If _cfg.Fields.ClientID.HasValue Then
					.IsWWAgency = DataLayer.Client_Search.Get(Nothing, _cfg.Fields.ClientID, Nothing, False, False, False, False, Nothing) _
														.GetSingleValue(Of Boolean)(Silos.Client_Search.Fields.ISWWAGENCY, True)
				Else
					.IsWWAgency = CType(Nothing, Boolean)
				End If
				Me.IsWWAgency_TextChanged(sender, e)

				' --- SET DIRTY ---
				_cfg.DataBinder.IsDirty = True
				' --- REFRESH CONTROL PERMISSIONS
				Main_RefreshControlPermissions(UserInteractionType.Unspecified)

				' --- VALUE CHANGED EVENT CUSTOM METHOD (rules, warnings, etc)
				_cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(sender, e)
				' A message-only result ends the handler after the box is shown; the dirty flag
				' and permission refresh above have already been applied.
				If _cfg.CustomMethodResult.IsScreenDataException Then
					Throw New ScreenDataException(_cfg.CustomMethodResult)
				ElseIf _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False) : Return
				End If
			End With

		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub


	''' <summary>
	''' Copies the selected user's current location into both the dispatch and the sale location
	''' combos, each read by its own user lookup. Example: a user whose CURRENTLOCATIONID is 3 puts
	''' 3 in both; clearing the sale-by selection clears both.
	''' </summary>
	Public Sub SaleByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

				If .SaleByUIDComboBox.SelectedValue IsNot Nothing Then
					.DispatchLocationIDComboBox.SelectedValue = _
						DataLayer.DBUser.Get(.SaleByUIDComboBox.SelectedValue, False) _
							.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID, True)
				Else
					.DispatchLocationIDComboBox.SelectedValue = Nothing
				End If

				If .SaleByUIDComboBox.SelectedValue IsNot Nothing Then
					.SaleLocationIDComboBox.SelectedValue = _
						DataLayer.DBUser.Get(.SaleByUIDComboBox.SelectedValue, False) _
							.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID, True)
				Else
					.SaleLocationIDComboBox.SelectedValue = Nothing
				End If

				' --- SET DIRTY ---
				_cfg.DataBinder.IsDirty = True
				' --- REFRESH CONTROL PERMISSIONS
				Main_RefreshControlPermissions(UserInteractionType.Unspecified)

			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Clears the sale location, then either loads and shows the location list filtered by both
	''' agency flags or hides the combo when either flag is missing.
	''' </summary>
	Public Sub IsNotWWAgency_TextChanged(sender As Object, e As EventArgs)

		'DESIGN_ISSUE_COMMENT: NOT MESSAGED OUT, DOES ALTERATION TO CONTROL

		Try
			With _cfg.Fields

				' --- CLEAR CONTAINER
				.SaleLocationIDComboBox.SelectedValue = Nothing
				' --- DATABIND NOT INIT

				' --- INITIALISE COMBO BOX
				If .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing Then
					.SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable
					' The result is cached in the shared SCREENDATA slot; the first argument is
					' True only for a new order that has no SalesOrderID.
					SCREENDATA.SaleLocationIDComboBox_CACHEITEM = _
						DataLayer.Location_SimpleList.Get( _
							(.SalesOrderID Is Nothing), _
							False, _
							True, _
							CType(.IsNotWWAgency, Boolean), _
							CType(.IsWWAgency, Boolean), _
							False, _
							True, _
							False)
					' --- CHECK RESULT
					If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then
						' Rethrown as a ScreenDataException so the catch below aborts and closes
						' the screen with the load result's error details.
						Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
					End If
					' --- SET SUPPRESS EVENTS
					Settings.WFSV.IsSuppressEvents = True
					' --- INITIALIZE CONTROL
					.SaleLocationIDComboBox.Initialize( _
						SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, _
						Silos.Location_SimpleList.Fields.LOCATIONID, _
						Silos.Location_SimpleList.Fields.LOCATIONNAME)
					' --- RESET SUPPRESS EVENTS
					Settings.WFSV.IsSuppressEvents = False
				Else
					' The selection was already cleared above, so Main_IsValid stays False until
					' the combo is shown and a location chosen.
					.SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Invisible
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Same steps as IsNotWWAgency_TextChanged. A client change runs both, so the list is loaded
	''' twice and the later load uses both new flags.
	''' </summary>
	Public Sub IsWWAgency_TextChanged(sender As Object, e As EventArgs)

		'DESIGN_ISSUE_COMMENT: NOT MESSAGED OUT, DOES ALTERATION TO CONTROL

		Try
			With _cfg.Fields

				' --- CLEAR CONTAINER
				.SaleLocationIDComboBox.SelectedValue = Nothing
				' --- DATABINDER NOT INIT

				' --- REINITIALISE COMBO BOX
				If .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing Then
					.SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable
					SCREENDATA.SaleLocationIDComboBox_CACHEITEM = _
						DataLayer.Location_SimpleList.Get( _
							(.SalesOrderID Is Nothing), _
							False, _
							True, _
							CType(.IsNotWWAgency, Boolean), _
							CType(.IsWWAgency, Boolean), _
							False, _
							True, _
							False)
					' --- CHECK RESULT
					If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
					End If
					' --- SET SUPPRESS EVENTS
					Settings.WFSV.IsSuppressEvents = True
					' --- INITIALIZE CONTROL
					.SaleLocationIDComboBox.Initialize( _
						SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, _
						Silos.Location_SimpleList.Fields.LOCATIONID, _
						Silos.Location_SimpleList.Fields.LOCATIONNAME)
					' --- RESET SUPPRESS EVENTS
					Settings.WFSV.IsSuppressEvents = False
				Else
					.SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Invisible
				End If

			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Only marks dirty and refreshes permissions; unlike the sale location change, no custom hook
	''' runs for the dispatch location.
	''' </summary>
	Public Sub DispatchLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

				' --- SET DIRTY ---
				_cfg.DataBinder.IsDirty = True
				' --- REFRESH CONTROL PERMISSIONS
				Main_RefreshControlPermissions(UserInteractionType.Unspecified)

			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Marks dirty and refreshes permissions before the custom hook, so the hook sees the updated
	''' save button permission.
	''' </summary>
	Public Sub SaleLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

				' --- SET DIRTY ---
				_cfg.DataBinder.IsDirty = True
				' --- REFRESH CONTROL PERMISSIONS
				Main_RefreshControlPermissions(UserInteractionType.Unspecified)

				' --- VALUE CHANGED EVENT CUSTOM METHOD (rules, warnings, etc)
				_cfg.CustomMethodResult = _cfg.CustomMethods.SaleLocationIDComboBox_SelectedValueChanged(sender, e)
				If _cfg.CustomMethodResult.IsScreenDataException Then
					Throw New ScreenDataException(_cfg.CustomMethodResult)
				ElseIf _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False) : Return
				End If

			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region


#Region " --- SCREEN METHODS -------------------------------------------------------------------------------------- "

	''' <summary>
	''' Refresh control permissions.
	''' Repeatable logic goes in here for rule evaluations.
	''' Do direct control settings here, not in triggering event.
	''' Methods called here can trigger an additional call to this method by setting _cfg.DataBinder.IsDirty, this will NOT start another cycle
	''' </summary>
	''' <param name="userInteractionType"></param>
	''' <param name="gridName"></param>
	''' <remarks>
	''' DONT MESSAGE OUT ON ERROR. The user is considered blind at this point.
	''' If result is false, you will need to make your own message box call.
	''' </remarks>
	Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
		' The save button becomes editable only when Main_IsValid passes, otherwise read-only,
		' while the cancel button is always left editable.
		With _cfg.Fields

			' --- SAVE MANAGED ATTRIBUTES --- '
			Dim checkModalRule As Boolean = True 'DO NOT CHANGE THE VALUE ON THIS BOOLEAN VARIABLE

			' Example: a client and sale-by chosen but no sale location leaves isValid False, and
			' the save button is set ReadOnly.
			Dim isValid As Boolean = True
			' --- SET EXTRA VALIDATIONS HERE
			If Not Main_IsValid() Then isValid = False

			' --- MODAL / SAVE CHANGE ---
			Dim modalUpdatePermissionType As Security.PermissionType
			Dim modalLookupPermissionType As Security.PermissionType
			' Static keeps this value between calls on the same instance, starting False, so with
			' checkModalRule always True the modality branch runs only on the first call.
			Static isEditMode As Boolean

			' --- MODALITY ---
			If checkModalRule <> isEditMode Then
				isEditMode = checkModalRule
				If checkModalRule Then
					modalUpdatePermissionType = Security.PermissionType.Invisible
					modalLookupPermissionType = Security.PermissionType.ReadOnly
				Else
					modalUpdatePermissionType = Security.PermissionType.Editable
					modalLookupPermissionType = Security.PermissionType.Editable
				End If
			End If

			' --- LETS SET SOME PERMISSIONS AND RULES --- '

			' --- MAIN SAVE BUTTON PERMISSIONS ---
			If checkModalRule AndAlso isValid Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
			End If

			' --- MAIN CANCEL BUTTON CAPTIONS ---
			If Not checkModalRule Then
				' --- VIEW ONLY MODE
				.MainCancelButton.ResetCaption()
			Else
				' The ampersand makes C the mnemonic key in the caption; the else branch is the
				' one taken, since checkModalRule is always True.
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable

		End With
	End Sub

	''' <summary>
	''' Does this Dialog contain VALID but UNSAVED data.
	''' </summary>
	''' <returns></returns>
	Public Function Main_IsValid() As Boolean
		' Returns True only when client, sale-by, dispatch location and sale location all hold
		' values, checked in that order with an early False on the first one missing.
		With _cfg.Fields
			' --- CLIENT ---
			If Not .ClientID.HasValue Then Return False
			' --- SALE BY ---
			If Not .SaleByUIDComboBox.SelectedValue.HasValue Then Return False
			' --- DISPATCH LOCATION ---
			If Not .DispatchLocationIDComboBox.SelectedValue.HasValue Then Return False
			' --- SALE LOCATION ---
			If Not .SaleLocationIDComboBox.SelectedValue.HasValue Then Return False

			Return True
		End With
	End Function

	''' <summary>
	''' Get a state object to help determine current dialog status.
	''' </summary>
	''' <returns></returns>
	Protected Function GetState() As State
		' The first flag is True when SalesOrderID is Nothing and the second when it is set, so
		' exactly one of the two is True.
		With _cfg.Fields
			Return New State( _
									(.SalesOrderID Is Nothing), _
									(.SalesOrderID IsNot Nothing))
		End With
	End Function

	''' <summary>
	''' The state is captured before the save button permissions are reset and reapplied.
	''' </summary>
	Public Sub RefreshState()
		Try : With _cfg.Fields

				' --- SET CurrentState
				_currentState = GetState()

				' --- MAIN SAVE BUTTON ---
				.MainSaveButton.ControlPermissions.ResetState()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Stops silently unless the save button is currently Editable and the binder pre-save passes.
	''' An exception from the custom pre-save hook is logged and ends the save without aborting the
	''' screen.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

		' --- SET SAVE RESULTS ---
		Dim allValidationsPassed As Boolean = True
		Dim allSavesPassed As Boolean = True
		' allSavesPassed keeps its True start, so the branches below depend only on whether
		' Main_Save succeeded.
		Dim allPostSavesPassed As Boolean = False

		With _cfg.Fields
			If CType(.MainSaveButton.ControlPermissions.CurrentPermissionType, Security.PermissionType) <> Security.PermissionType.Editable Then Return
			If Not _cfg.DataBinder.Main_PreSave Then Return

			' --- PRESAVE EVENT CUSTOM METHOD
			Try
				_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					Return
				End If
			Catch exCustom As Exception
				MainForm.LogCustomMethodException(exCustom) : Return
			End Try

			allValidationsPassed = _cfg.DataBinder.Main_Save()
			If allValidationsPassed Then allPostSavesPassed = True

			' --- CLOSE_ON_SAVE
			If allValidationsPassed And allSavesPassed Then
				If _cfg.IsCloseOnSave Then
					' Setting DialogResult does not leave this method, so Main_PostSave below
					' still runs while the dialog is closing.
					DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
				ElseIf Not _cfg.IsResetOnSave Then
					' Without close-on-save or reset-on-save the screen is reinitialised before
					' post-save; with reset-on-save the same refresh happens after post-save.
					_cfg.IsInitialised = False : _cfg.Refresh()
				End If
			End If

			' --- POST-SAVE LOGIC
			If allPostSavesPassed Then
				' Main_PostSave reports its own failures in message boxes.
				_cfg.BusinessLogic.Main_PostSave()
			End If

			' --- RESET_ON_SAVE
			If allValidationsPassed And allSavesPassed Then
				If _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False : _cfg.Refresh()
				End If
			End If

		End With
	End Sub

	''' <summary>
	''' Sets the Cancel result directly, with no dirty check or confirmation.
	''' </summary>
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' --- SET CANCEL RESULT
			DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
		End With
	End Sub

	''' <summary>
	''' Line totals are calculated before order totals, and the order totals still run when the line
	''' totals fail. Each failure shows its user message and only non-validation failures are
	''' logged. Returns False if either calculation failed.
	''' </summary>
	Friend Function Main_PostSave() As Boolean
		With _cfg.Fields

			' With no order id there is nothing to total, so the message is shown and no
			' calculation runs.
			If Not .SalesOrderID.HasValue Then
				MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL", False)
				Return False
			End If

			Dim result As Boolean = True
			Dim actionResult As ProcResult

			' --- CALC STATIC TOTALS NEEDED BY DISPLAYED OUTPUTS OR SAVES

			actionResult = DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
			If Not actionResult.Success Then
				result = False
				If actionResult.IsNotValidation Then MainForm.LogScreenProcResultError(actionResult)
				MessageBoxHelper.ShowOK(actionResult.UserErrorMessage(Nothing, Nothing), False)
			End If

			actionResult = DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
			If Not actionResult.Success Then
				result = False
				If actionResult.IsNotValidation Then MainForm.LogScreenProcResultError(actionResult)
				MessageBoxHelper.ShowOK(actionResult.UserErrorMessage(Nothing, Nothing), False)
			End If

			Return result

		End With
	End Function


#End Region

End Class
End Namespace
