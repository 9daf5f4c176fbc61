' Runs the dispatch confirmation dialog: keyboard shortcuts, save and cancel, button permissions
' and the recalculations after a save. A save goes through the data binder's pre-save check, a
' yes/no confirmation and the data binder save. It then runs a chain of data-layer procedures
' keyed by the sales order and client IDs. Every member works through the shared Configuration,
' reading its Fields, DataBinder, CustomMethods and dialog form and changing its IsInitialised,
' SpawnParameters and abort state. Errors in KeyDown and RefreshState become an abort-and-close on
' the Configuration, which is then reported as a critical screen error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Namespace SalesOrder_Dispatch.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration given at construction; every method reaches fields, helpers
        ''' and flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Replaced on each RefreshState call; both flags read False until the first refresh.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property


		Public Sub New(config As Configuration)
				_cfg = config
			End Sub

			''' <summary>
			''' F7 and F8 move focus backward and forward through tab stops, while F12 and F11 only
			''' highlight the save and cancel buttons. Alt+S and Alt+C run the save or cancel
			''' handler, and only when that button currently has Full permission.
			''' </summary>
			Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
				Try
					With _cfg
						If e.KeyCode = Keys.F7 Then
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
						ElseIf e.KeyCode = Keys.F8 Then
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
						ElseIf e.KeyCode = Keys.F12 Then
							_cfg.Fields.MainSaveButton.Highlight()
						ElseIf e.Alt And e.KeyCode = Keys.S Then
							If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
								.Fields.MainSaveButton.Select()
								' Sender and event args are Nothing because the handler reads
								' neither.
								.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
							End If
						ElseIf e.KeyCode = Keys.F11 Then
							_cfg.Fields.MainCancelButton.Highlight()
						ElseIf e.Alt And e.KeyCode = Keys.C Then
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
								.Fields.MainCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If
					End With
				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    ' Any other exception is recorded with error type 19 and the exception itself
                    ' for the Finally block to report.
                    _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
                Finally
                    ' Checked in Finally so a flagged abort is reported whichever Catch branch set
                    ' it.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "KeyDown")
                End Try
			End Sub

		''' <summary>
		''' With recFound and isOK both fixed at True, the save button gets Full modal permission
		''' and the cancel caption becomes "&amp;Cancel", giving the Alt+C mnemonic.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			With _cfg.Fields
				Dim recFound As Boolean = True
				Dim isOK As Boolean = True
				Dim modalMainPermissionType As PermissionType
				Dim modalWhereMainPermissionType As PermissionType
				' Static keeps its value between calls on this instance, so the branch below runs
				' only when recFound differs from the previous call's value.
				Static recFoundTag As Boolean
				If recFound <> recFoundTag Then
					recFoundTag = recFound
					If recFound Then
						modalMainPermissionType = PermissionType.ReadWrite
						modalWhereMainPermissionType = PermissionType.Read
					Else
						modalMainPermissionType = PermissionType.Full
						modalWhereMainPermissionType = PermissionType.Full
					End If
				End If
				If recFound AndAlso isOK Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Read
				End If
				If Not recFound Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
			End With
		End Sub
		''' <summary>
		''' Add is True when SalesOrderID is Nothing and Edit when it holds a value; for example, an
		''' empty ID gives Add=True, Edit=False.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State( _
				 .SalesOrderID Is Nothing, _
				 .SalesOrderID.HasValue _
				)
			End With
		End Function
		''' <summary>
		''' Recomputes CurrentState, then resets and reapplies the save button's permission so it
		''' reflects the modal permission set just before by Configuration.Refresh.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()
					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "RefreshState")
            End Try

        End Sub
        ''' <summary>
        ''' Stops unless the save button has Full permission, the data binder's pre-save passes and
        ''' the user confirms; then it saves. On success the dialog closes with OK, reloads in place
        ''' or resets after post-save, and Main_PostSave runs only when the database save succeeded.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim dbOK As Boolean = True
			Dim postProcOK As Boolean = True
			Dim anyOK As Boolean = False
			With _cfg.Fields
				If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then Exit Sub
				If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
				If Not _cfg.BusinessLogic.Main_PreSave() Then Exit Sub
				dbOK = _cfg.DataBinder.Main_Save()
				If dbOK Then anyOK = True
				If dbOK And postProcOK Then
					If _cfg.IsCloseOnSave Then
						' Setting DialogResult on a modal WinForms form closes it. IsCloseOnSave
						' defaults to True, so this is the usual path, and post-save still runs
						' below.
						DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						' Clearing IsInitialised makes Refresh reload the controls, and the saved
						' SalesOrderID is put into the spawn parameters before that reload.
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.SalesOrderID = .SalesOrderID
						_cfg.Refresh()
					End If
				End If
				' Runs after the close or reload branch, so with close-on-save the recalculations
				' happen once the dialog result is already set.
				If anyOK Then _cfg.BusinessLogic.Main_PostSave()
				If dbOK And postProcOK Then
					If _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Setting DialogResult.Cancel closes the modal dialog without saving.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
			End With
		End Sub
        ''' <summary>
        ''' Runs, in fixed order, the purchase order line totals, purchase order totals, sales order
        ''' line totals, sales order totals, stock movements, client balance and finally the
        ''' duty-only custom method. A failure never stops the chain: it clears isOK, logs
        ''' non-validation errors, shows the user message and moves on. For example, if only the
        ''' client balance fails, every other step still runs and False is returned.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            Dim isOK As Boolean = True
            With _cfg.Fields
                Dim procResult As ProcResult
                Dim customMethodResult As ICustomMethodResult
                procResult = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(Nothing, .SalesOrderID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                procResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(Nothing, .SalesOrderID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                procResult = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                procResult = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                procResult = RENNONOR.DataLayer.Movement_PopulateSalesOrderStock.Execute(.SalesOrderID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                procResult = RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                If Not procResult.Success Then
                    isOK = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Dispatch\SalesOrder_Dispatch.Editor\BusinessLogic.vb", "Main_PostSave")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                customMethodResult = _cfg.CustomMethods.PurchaseOrder_DutyOnly(Nothing, Nothing)
                If Not customMethodResult.Success Then
                    isOK = False
                    If customMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
                    End If
                End If
            End With
            Return isOK
        End Function
        ''' <summary>
        ''' Answering No returns False and ends MainSaveButton_Click before anything is saved; any
        ''' other answer lets the save go ahead.
        ''' </summary>
        Friend Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim preConfirm As String = "Are you sure you want to mark this Sales Order as dispatched?"

                If Not String.IsNullOrEmpty(preConfirm) Then
                    If MessageBoxHelper.ShowYesNo(preConfirm, False) = System.Windows.Forms.DialogResult.No Then Return False
                End If
                Return True
            End With
        End Function
    End Class
End Namespace
