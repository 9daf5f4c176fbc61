' Runs the purchase order details screen: it handles buttons, shortcut keys, grid events and field
' edits, opens editor dialogs and linked screens, and decides which tabs and controls are shown,
' enabled or hidden. Every handler works through the Configuration held in _cfg, whose Fields,
' DataBinder and Refresh are shared state for the whole screen. RefreshState turns the loaded
' fields into a State snapshot through GetState, then takes each control through reset, state
' rules and apply. Edits set the binder or grid dirty flags. The RefreshControlPermissions methods
' then switch the main form into or out of modal mode whenever that dirty flag changes. Save,
' cancel and status actions call data-layer procedures, recalculate totals and then reload the
' screen through _cfg.Refresh.
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Classes
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Base
Imports CloudStreet.Reporting.DataClasses
Imports CloudStreet.Reporting

Namespace PurchaseOrder.Details

	''' <summary>
	''' Holds no record data of its own: apart from the configuration it keeps only the last State
	''' snapshot and two previous-dirty flags, which the permission methods use to detect modal
	''' transitions.
	''' </summary>
	Public Class BusinessLogic

		#Region " Variables "

		'Specific
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Snapshot written only by RefreshState from GetState. It can lag behind field edits until
		''' the next RefreshState pass, so code that needs the live status
		''' (RefreshState_PurchaseOrderLineGrid) builds its own.
		''' </summary>
		Private _currentState As State

		''' <summary>
		''' Read-only view of the last snapshot for the rest of the screen; callers see whatever
		''' RefreshState computed last, not the current field values.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return Me._currentState
			End Get
		End Property

		#End Region

		#Region " Constructor / Disposer / DB Connection "

		''' <summary>
		''' The configuration is the single source of fields, binder, refresh and error handling for
		''' every handler below, so it must be fully built before any screen event reaches this
		''' class.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

		#End Region

		#Region " TabChanged "

		''' <summary>
		''' Any tab switch reloads through the configuration. The RefreshGrids methods below then
		''' decide per tab whether a grid really rebinds or keeps its current rows.
		''' </summary>
		Friend Sub TabChanged(ByVal sender As Object, ByVal e As System.EventArgs)

			Me._cfg.Refresh()

		End Sub

		#End Region

		#Region " Button Events "

		''' <summary>
		''' Creates a new order. The editor dialog is seeded with the current user as purchaser, and
		''' only when it returns an ID does a separate details screen open for that ID; this screen
		''' is left as it is.
		''' </summary>
		Public Sub ADDPURCHASEORDERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				' OpenDialog blocks until the editor closes, so everything after it works on the
				' finished dialog result.
				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Editor.Configuration), New Editor.SpawnParameters With {.PurchaseByUID = Settings.WFSV.CurrentUser.UserID})
				' The result fields are cast to the editor's Fields type before the cancel test,
				' so the dialog has to return that type even when the user cancels.
				With CType(result.Fields, Editor.Fields)
					If result.Result = DialogResult.Cancel Then Exit Sub
					' A dialog that closes without an ID leaves no order to show, so nothing
					' opens. Example: the editor returns OK but PurchaseOrderID is empty, and the
					' handler exits.
					If Not .PurchaseOrderID.HasValue Then
						Exit Sub
					End If

					' The ID is read from result.Fields again here; it is the same value that was
					' checked for HasValue just above.
					My.Forms.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.PurchaseOrderID = CType(result.Fields, Editor.Fields).PurchaseOrderID}, False)

				End With

			End With


		End Sub

		''' <summary>
		''' Opens the process editor for this order. When it closes, the screen reloads only if it
		''' has no unsaved edits and the dialog either completed or reported a row-version
		''' validation.
		''' </summary>
		Public Sub EDITPURCHASEORDER_PROCESSBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				' The editor gets only this order's ID; it reads the rest of what it needs itself.
				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrder_Process.Editor.Configuration), New PurchaseOrder_Process.Editor.SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.PurchaseOrderID})

				' While the binder is dirty the reload is skipped entirely, so a dialog result
				' never triggers a refresh over a screen that has pending changes.
				If Not Me._cfg.DataBinder.IsDirty Then
					' Example: OK gives a reload; Cancel with no row-version flag gives no reload;
					' Cancel with HasRowVersionValidation set still reloads.
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						Me._cfg.Refresh()
					End If
				End If

			End With


		End Sub

		''' <summary>
		''' Same open-then-conditional-reload rule as the process button, using the delivery
		''' check-in editor keyed by this order's ID.
		''' </summary>
		Public Sub EDITPURCHASEORDER_DELIVERYCHECKINBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrder_DeliveryCheckIn.Editor.Configuration), New PurchaseOrder_DeliveryCheckIn.Editor.SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.PurchaseOrderID})

				If Not Me._cfg.DataBinder.IsDirty Then
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						Me._cfg.Refresh()
					End If
				End If

			End With


		End Sub

		''' <summary>
		''' Navigates to the linked sales order in its own screen. RefreshState hides this button
		''' when the state has no related sales order ID, so the ID passed here is expected to be
		''' set.
		''' </summary>
		Public Sub MAIN_EDITSALESORDERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				' The last argument False is passed through unchanged to OpenScreen, as in the
				' other link buttons.
				Base.App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = Me._cfg.Fields.RelatedSalesOrderID}, False)

			End With

		End Sub

		''' <summary>
		''' Opens another instance of this same details screen, keyed by the duty-only purchase
		''' order ID instead of this order's own ID.
		''' </summary>
		Public Sub MAIN_EDITPURCHASEORDERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.DutyOnlyPurchaseOrderID}, False)

			End With

		End Sub

		''' <summary>
		''' Opens the related bonded pick list. Like the other link buttons, it relies on
		''' RefreshState hiding it when the link is absent.
		''' </summary>
		Public Sub MAIN_EDITBONDEDPICKLISTBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Base.App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.BondedPickList.Details.Configuration), New QUAVIRA.Main.Screens.BondedPickList.Details.SpawnParameters With {.BondedPickListID = Me._cfg.Fields.RelatedPickListID}, False)

			End With

		End Sub

		#End Region

		#Region " AddRow Events "

		''' <summary>
		''' Adds a line through the line editor dialog. The new row is not inserted into the grid
		''' here; it only appears through the conditional reload afterwards.
		''' </summary>
		Public Sub PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine.Editor.Configuration), New PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.PurchaseOrderID})

				If Not Me._cfg.DataBinder.IsDirty Then
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						Me._cfg.Refresh()
					End If
				End If

			End With

		End Sub

		''' <summary>
		''' Adds a delivery order line for this order through its editor, then reloads under the
		''' same dirty and dialog-result conditions as the other add buttons.
		''' </summary>
		Public Sub DELIVERYORDERLINE_ADDDELIVERYORDERLINEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.DeliveryOrderLine.Editor.Configuration), New DeliveryOrderLine.Editor.SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.PurchaseOrderID})

				If Not Me._cfg.DataBinder.IsDirty Then
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						Me._cfg.Refresh()
					End If
				End If

			End With

		End Sub

		''' <summary>
		''' Credit request lines are added the same way. The editor receives only this order's ID,
		''' and the credit grid sees the new line after the reload.
		''' </summary>
		Public Sub PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Dim result As ScreenResult = Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration), New PurchaseOrderCreditLine.Editor.SpawnParameters With {.PurchaseOrderID = Me._cfg.Fields.PurchaseOrderID})

				If Not Me._cfg.DataBinder.IsDirty Then
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						Me._cfg.Refresh()
					End If
				End If

			End With

		End Sub

		#End Region

		#Region " Bottom Panel Button Events "

		''' <summary>
		''' Delegates to CancelPurchaseOrder, which asks for confirmation, runs the procedures and
		''' reloads the screen by itself.
		''' </summary>
		Public Sub CancelPurchaseOrderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				Me._cfg.BusinessLogic.CancelPurchaseOrder()

			End With

		End Sub

		''' <summary>
		''' Switches the pending status. Exactly one of IsNotPending and IsPending must be true for
		''' the button to act; any other combination is logged as a screen runtime error and shown
		''' to the user.
		''' </summary>
		Public Sub PendingPurchaseOrderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields


				' Reading .Value requires both flags to hold a value; they come from the loaded
				' record.
				Dim bool1 As Boolean = .IsNotPending.Value
				Dim bool2 As Boolean = .IsPending.Value

				' BoolCount over the pair. Example: IsNotPending True and IsPending False gives 1
				' and proceeds; both False gives 0 and the "no valid action" message.
				Dim count As Integer = GeneralHelpers.BoolCount(New Boolean() {bool1, bool2})

				' Check only one button action is possible
				If count <> 1 Then
					' The message is built first so that the same text goes to both the runtime
					' error log and the message box.
					Dim s As String = String.Empty
					If count = 0 Then s = "There is no valid action for this button"
					If count > 1 Then s = "There is more than one valid action for this button"
					My.Forms.MainForm.LogScreenRuntimeError(s)
					MessageBoxHelper.ShowOK(s)
					Exit Sub
				End If

				' PendingPurchaseOrder reads the two flags again itself to choose between setting
				' pending and reopening.
				If bool1 Then Me._cfg.BusinessLogic.PendingPurchaseOrder()
				If bool2 Then Me._cfg.BusinessLogic.PendingPurchaseOrder()

			End With

		End Sub

		#End Region

		#Region "KeyDown"

		' KeyDown - Default Processing is done in the Base Configuration for this screen to cater for default processing for all screens.

		Public Sub KeyDown(ByVal e As KeyEventArgs)

			' Built-in shortcuts run inside this Try. Each handled key leaves with Exit Sub, which
			' still runs Finally but also skips the custom KeyDown hook further down.
			Try

				' Shortcut targets depend on the selected tab name, compared as the literal
				' strings "Main" and "PurchaseOrderLine"; other tabs get no save or cancel
				' shortcut.
				With Me._cfg

					'no specific entity logic required

					If e.KeyCode = Keys.F7 Then    'Next control
						' F7 moves focus forward from the active control.
						Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
						Exit Sub
					End If

					If e.KeyCode = Keys.F8 Then    'Previous control
						Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
						Exit Sub
					End If

					' F12 only moves focus to the save button of the Main or PurchaseOrderLine
					' tab. It does not click it; the click path is Alt-S below.
					If e.KeyCode = Keys.F12 Then   'Save
						If .Fields.Tabs.SelectedTab = "Main" Then Me._cfg.Fields.MainSaveButton.Select()
						If .Fields.Tabs.SelectedTab = "PurchaseOrderLine" Then Me._cfg.Fields.PurchaseOrderLineSaveButton.Select()
						Exit Sub
					End If

					' Alt-S both focuses and clicks a save button, but only when that button's
					' permission is Enabled and its tab is selected. The save handlers repeat the
					' Enabled test themselves.
					If e.Alt And e.KeyCode = Keys.S Then    ' Alt-S for Save button
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
						' The line tab's Alt-S goes to PurchaseOrderLineSaveButton_Click, which
						' saves the grid rather than the header fields.
						If .Fields.PurchaseOrderLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "PurchaseOrderLine" Then
							.Fields.PurchaseOrderLineSaveButton.Select()
							.BusinessLogic.PurchaseOrderLineSaveButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If

					' F11 mirrors F12 for the cancel buttons: focus only, no click.
					If e.KeyCode = Keys.F11 Then    'Cancel
						If Me._cfg.Fields.Tabs.SelectedTab = "Main" Then Me._cfg.Fields.MainCancelButton.Select()
						If Me._cfg.Fields.Tabs.SelectedTab = "PurchaseOrderLine" Then Me._cfg.Fields.PurchaseOrderLineCancelButton.Select()
						Exit Sub
					End If

					' Alt-C runs CancelButton_Click for either tab. That single handler closes a
					' new order's screen or reloads an existing one, whichever tab is active.
					If e.Alt And e.KeyCode = Keys.C Then    ' Alt-C for Cancel button
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainCancelButton.Select()
							' The main and line cancel buttons share one handler, so the tab only
							' decides which button gets focus.
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
						If .Fields.PurchaseOrderLineCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "PurchaseOrderLine" Then
							.Fields.PurchaseOrderLineCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If

				End With

			Catch ex1 As ScreenDataException
				' Screen data errors carry their own error type, parameter text and user message
				' into the abort request.
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				' Any other exception is recorded with the default error type and the exception
				' itself.
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				' Once an abort is flagged, the main form handles the critical error. The same
				' Finally appears in each guarded handler in this class.
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

			Try
				' Custom screen code gets the key only when none of the shortcuts above handled
				' it. Its exceptions are only logged and never abort the screen.
				Me._cfg.CustomMethods.KeyDown(e)
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
			End Try

		End Sub

		#End Region

		#Region " Tab Grid Refreshes "

		#Region " PurchaseOrderLineTab "

		''' <summary>
		''' Rebinds the line grid only when needed. The grid is initialised on first use and its
		''' state permissions are recalculated on every call. Data is reloaded when the screen is
		''' not yet initialised, the grid is dirty, or the cached grid data is no longer valid.
		''' </summary>
		Public Sub RefreshGrids_PurchaseOrderLineTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				' Initialise runs once per grid. Later tab visits find IsInitialised set and skip
				' it.
				If Not .PurchaseOrderLineGrid.IsInitialised Then
					.PurchaseOrderLineGrid.Initialise()
				End If

				' State permissions are refreshed before the possible rebind, so the grid and its
				' delete button follow the cancel, confirm and pending status even when the rows
				' are kept.
				Me._cfg.BusinessLogic.RefreshState_PurchaseOrderLineGrid()

				' Example: returning to an untouched tab with valid cached data skips the rebind;
				' after rows are added the grid is dirty, so it reloads and re-enables dependency
				' linkage.
				If Me._cfg.IsInitialised AndAlso Not .PurchaseOrderLineGrid.IsDirty AndAlso PurchaseOrderLineGrid_DATA.IsValid Then

					' Client is switching between tabs.

				Else

					' a) First time the tab is selected
					' b) Previously the tab was selected and something has changed that results in a
					' refresh being required, e.g. the grid is dirty (new rows added).

					Me._cfg.DataBinder.Refresh_PurchaseOrderLineGrid()

					' Enable dependency grid linkage.
					.PurchaseOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				End If

			End With

		End Sub

		''' <summary>
		''' Same three-part test as the line tab, but no state permissions are recalculated for the
		''' delivery order line grid.
		''' </summary>
		Public Sub RefreshGrids_DeliveryOrderLineTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				If Not .DeliveryOrderLineGrid.IsInitialised Then
					.DeliveryOrderLineGrid.Initialise()
				End If

				' The cached data validity flag belongs to the grid's data holder, not to the
				' grid, so it can be invalidated from elsewhere without touching the control.
				If Me._cfg.IsInitialised AndAlso Not .DeliveryOrderLineGrid.IsDirty AndAlso DeliveryOrderLineGrid_DATA.IsValid Then

					' Client is switching between tabs.

				Else

					' a) First time the tab is selected
					' b) Previously the tab was selected and something has changed that results in a
					' refresh being required, e.g. the grid is dirty (new rows added).

					Me._cfg.DataBinder.Refresh_DeliveryOrderLineGrid()

					' Enable dependency grid linkage.
					.DeliveryOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				End If

			End With

		End Sub

		#End Region

		#Region " PurchaseOrderLine_DeliveryTab "

		''' <summary>
		''' Filtered deliveries tab. The grid binds only when the binder reports every filter as
		''' set; otherwise it is cleared and hidden.
		''' </summary>
		Public Sub RefreshGrids_PurchaseOrderLine_DeliveryTab(ByVal sender As Object, ByVal e As System.EventArgs)

			' Avoid recursive event trigger
			If Me._cfg.IsScreenTabFilterRefreshInProgress Then
				' Leaving here while a screen-wide filter refresh is running stops that refresh
				' from re-entering this method.
				Exit Sub
			End If

			' Avoid for-loop combo box progression event triggers
			If Me._cfg.TabFilterEventTally.HasEvents Then
				' The combo box handler below raises the tally while it resets cached data, and
				' this check makes any refresh triggered during that window return immediately.
				Exit Sub
			End If

			' Exit when all filters are not specified
			With Me._cfg
				' Whether the filters are complete is decided by the binder, not here.
				If .DataBinder.PurchaseOrderLine_DeliveryTabFilters_IsValid() Then

					' Initialise
					If Not .Fields.PurchaseOrderLine_DeliveryGrid.IsInitialised Then
						.Fields.PurchaseOrderLine_DeliveryGrid.Initialise()
					End If


					' Same keep-or-rebind test as the other grid tabs, applied only once the
					' filters are valid.
					If Me._cfg.IsInitialised AndAlso Not .Fields.PurchaseOrderLine_DeliveryGrid.IsDirty AndAlso PurchaseOrderLine_DeliveryGrid_DATA.IsValid Then

						' Client is switching between tabs.

					Else

						' a) First time the tab is selected
						' b) Previously the tab was selected and something has changed that results in a
						' refresh being required, e.g. the grid is dirty (new rows added).

						.DataBinder.Refresh_PurchaseOrderLine_DeliveryGrid()

						' Enable dependency grid linkage.
						.Fields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

					End If

				Else

					' Filter values not set therefore clear grid and set permissions
					.Fields.PurchaseOrderLine_DeliveryGrid.Clear()
					' Hidden through the dependency permission, so the grid comes back once the
					' filters are complete and the branch above sets Enabled again.
					.Fields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.DependencyPermissionType = PermissionType.Invisible

				End If
			End With

		End Sub


		''' <summary>
		''' Credit request grid, using the same initialise and rebind rule as the line tabs.
		''' </summary>
		Public Sub RefreshGrids_PurchaseOrderCreditLineTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				If Not .PurchaseOrderCreditLineGrid.IsInitialised Then
					.PurchaseOrderCreditLineGrid.Initialise()
				End If

				If Me._cfg.IsInitialised AndAlso Not .PurchaseOrderCreditLineGrid.IsDirty AndAlso PurchaseOrderCreditLineGrid_DATA.IsValid Then

					' Client is switching between tabs.

				Else

					' a) First time the tab is selected
					' b) Previously the tab was selected and something has changed that results in a
					' refresh being required, e.g. the grid is dirty (new rows added).

					Me._cfg.DataBinder.Refresh_PurchaseOrderCreditLineGrid()

					' Enable dependency grid linkage.
					.PurchaseOrderCreditLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				End If

			End With

		End Sub


		#End Region


		''' <summary>
		''' Supplier invoice reconciliation grid, using the same rebind rule; no state permissions
		''' apply to it here.
		''' </summary>
		Public Sub RefreshGrids_SupplierInvoiceReconciliationTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				If Not .SupplierInvoiceReconciliationGrid.IsInitialised Then
					.SupplierInvoiceReconciliationGrid.Initialise()
				End If

				If Me._cfg.IsInitialised AndAlso Not .SupplierInvoiceReconciliationGrid.IsDirty AndAlso SupplierInvoiceReconciliationGrid_DATA.IsValid Then

					' Client is switching between tabs.

				Else

					' a) First time the tab is selected
					' b) Previously the tab was selected and something has changed that results in a
					' refresh being required, e.g. the grid is dirty (new rows added).

					Me._cfg.DataBinder.Refresh_SupplierInvoiceReconciliationGrid()

					' Enable dependency grid linkage.
					.SupplierInvoiceReconciliationGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				End If

			End With

		End Sub

		#End Region

		#Region " RefreshState_Grids "

		#Region " RefreshState_PurchaseOrderLineGrid "

		''' <summary>
		''' Recomputes the line grid's state permissions from the current fields. The grid is Denied
		''' for cancelled or confirmed orders, and its delete column is hidden for cancelled,
		''' confirmed or pending orders.
		''' </summary>
		Public Sub RefreshState_PurchaseOrderLineGrid()

			Try

				With Me._cfg.Fields

					' A fresh snapshot is used instead of _currentState, so the result does not
					' depend on whether RefreshState has already run.
					Dim gridState As State = Me.GetState
					' Reset first, so a status that no longer applies, such as a reopened order,
					' does not keep an old Denied or Invisible.
					.PurchaseOrderLineGrid.ControlPermissions.ResetState()
					Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.ResetState()

					' Example: a confirmed order gets Denied on the grid and Invisible on the
					' delete button; a pending order keeps the grid usable but hides delete.
					If gridState.IsCancelled Then .PurchaseOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.Denied
					If gridState.IsConfirmed Then .PurchaseOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.Denied
					If gridState.IsCancelled Then Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If gridState.IsConfirmed Then Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If gridState.IsPending Then Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Only the delete button's permission is applied in this method; the grid's
					' new state value is set but applied elsewhere.
					Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub

		#End Region

		#End Region

		#Region " Grid Event Methods "

		#Region " PurchaseOrderLineGrid Events "

		''' <summary>
		''' Runs after a line grid edit. It stores the changed row's validity in its ISVALID column,
		''' then refreshes the line tab's modal and save permissions, which read that column through
		''' PurchaseOrderLineGrid_IsValid.
		''' </summary>
		Public Sub PurchaseOrderLineGrid_GridChanged(ByVal sender As System.Object, ByVal row As GridRow)

			#If DEBUG Then
			System.Diagnostics.Debug.Print("BL:PurchaseOrderLineGrid_GridChanged")
			#End If

			' Without a row the validity column is not touched, but the permission refresh still
			' runs.
			If Not row Is Nothing Then
				row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID) = Me.PurchaseOrderLineGrid_RowIsValid(row)
			End If

			' The row flag must be written before this call, otherwise the save button is decided
			' from the previous validity.
			Call PurchaseOrderLine_RefreshControlPermissions(UserInteractionType.GridChange, Me._cfg.Fields.PurchaseOrderLineGrid.Name)

			#If DEBUG Then
			System.Diagnostics.Debug.Print("BL:PurchaseOrderLineGrid_OnGridChanged")
			#End If

		End Sub

		''' <summary>
		''' Dispatches grid button clicks by the button's name string; a name that matches no case
		''' does nothing.
		''' </summary>
		Public Sub PurchaseOrderLineGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)

			#If DEBUG Then
			System.Diagnostics.Debug.Print("PurchaseOrderLineGrid_ButtonClick " & buttonName)
			#End If

			Dim screenFields As Fields = Me._cfg.Fields

			' The case strings must match the grid's button names exactly, including upper case.
			Select Case buttonName

				Case "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON"

					' A row without a stored ID cannot be opened in the editor, so the click is
					' ignored.
					If row.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
					With Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine.Editor.Configuration), New QUAVIRA.Main.Screens.PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderLineID = CType(row.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID), Integer?)})
						' Reload uses the same dialog-result rule as the toolbar buttons, but the
						' screen's dirty flag is not checked here.
						If .Result <> DialogResult.Cancel OrElse .HasRowVersionValidation Then
							Me._cfg.Refresh()
						End If
					End With

				' Delete either removes a row that was never stored or toggles a deleted mark on a
				' stored row, then marks the grid dirty.
				Case "PURCHASEORDERLINEGRID_DELETEBUTTON"

					' Rejects a row that is not newly added yet has no ID, since there is nothing
					' in the database to mark.
					If Not screenFields.PurchaseOrderLineGrid.CurrentRow.IsAdded AndAlso screenFields.PurchaseOrderLineGrid.CurrentRow.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
						Exit Sub
					End If

					' Both Nothing and DBNull mean the row was never stored, so it is removed from
					' the grid outright.
					If screenFields.PurchaseOrderLineGrid.CurrentRow.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing OrElse screenFields.PurchaseOrderLineGrid.CurrentRow.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is DBNull.Value Then
						screenFields.PurchaseOrderLineGrid.DeleteCurrentRow()
					Else
						' Example: a stored row with ISDELETED False becomes True; a second click
						' flips it back to False, undoing the mark before any save.
						screenFields.PurchaseOrderLineGrid.CurrentRow.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED) = Not screenFields.PurchaseOrderLineGrid.CurrentRow.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED)
					End If
					' Repainting shows the changed deleted mark at once.
					screenFields.PurchaseOrderLineGrid.RepaintCurrentRow()
					' Marking the screenFields dirty makes the line Save button appear through the
					' permission refresh below.
					screenFields.PurchaseOrderLineGrid.IsDirty = True
					' Calling GridChanged directly revalidates the row and runs the permission
					' refresh, as a normal edit would.
					Me.PurchaseOrderLineGrid_GridChanged(screenFields.PurchaseOrderLineGrid, screenFields.PurchaseOrderLineGrid.CurrentRow)

			End Select

		End Sub

		#End Region

		#Region " DeliveryOrderLineGrid Events "

		''' <summary>
		''' Only the edit button is handled. It opens the delivery order line editor for the row's
		''' ID and reloads on the usual dialog-result rule.
		''' </summary>
		Public Sub DeliveryOrderLineGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)

			#If DEBUG Then
			System.Diagnostics.Debug.Print("DeliveryOrderLineGrid_ButtonClick " & buttonName)
			#End If

			Dim screenFields As Fields = Me._cfg.Fields

			Select Case buttonName

				Case "DELIVERYORDERLINEGRID_EDITDELIVERYORDERLINEBUTTON"

					If row.Value(Fields.DeliveryOrderLineGrid_Columns.DeliveryOrderLineID) Is Nothing Then Exit Sub
					With Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.DeliveryOrderLine.Editor.Configuration), New QUAVIRA.Main.Screens.DeliveryOrderLine.Editor.SpawnParameters With {.DeliveryOrderLineID = CType(row.Value(Fields.DeliveryOrderLineGrid_Columns.DeliveryOrderLineID), Integer?)})
						If .Result <> DialogResult.Cancel OrElse .HasRowVersionValidation Then
							Me._cfg.Refresh()
						End If
					End With

			End Select

		End Sub


		''' <summary>
		''' Credit line edit opens its editor for the row's ID. Rows without an ID are ignored, and
		''' unknown button names do nothing.
		''' </summary>
		Public Sub PurchaseOrderCreditLineGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)

			#If DEBUG Then
			System.Diagnostics.Debug.Print("PurchaseOrderCreditLineGrid_ButtonClick " & buttonName)
			#End If

			Dim screenFields As Fields = Me._cfg.Fields

			Select Case buttonName

				Case "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON"

					If row.Value(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID) Is Nothing Then Exit Sub
					With Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration), New QUAVIRA.Main.Screens.PurchaseOrderCreditLine.Editor.SpawnParameters With {.PurchaseOrderCreditLineID = CType(row.Value(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID), Integer?)})
						If .Result <> DialogResult.Cancel OrElse .HasRowVersionValidation Then
							Me._cfg.Refresh()
						End If
					End With

			End Select

		End Sub

		#End Region

		#Region " PurchaseOrderLineGrid Events  "

		' RowClick
		Friend Sub PurchaseOrderLineGrid_RowClick(Sender As Object, column As GridColumn, row As GridRow)

			' Only the error icon column reacts, and only on rows whose error flag is set; these
			' are the icons the line save message tells the user to click.
			Dim screenFields As Fields = Me._cfg.Fields

			If column.Equals(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG) Then
				' An empty error text falls back to a generic message instead of an empty box.
				If row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CType(row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT), String))
				Else
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
				End If
				Exit Sub
			End If

		End Sub

		' RowDoubleClick
		Friend Sub PurchaseOrderLineGrid_RowDoubleClick(Sender As Object, row As GridRow)

			Dim screenFields As Fields = Me._cfg.Fields

			' A double-click acts as the edit button when that button is Enabled. It also acts
			' when the button is only Denied and is neither a data action nor blocked by modal
			' permissions.
			If Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Denied AndAlso Not Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.IsDataAction AndAlso Not Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.IsModal) Then
				Me.PurchaseOrderLineGrid_ButtonClick(Sender, "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON", row)
			End If

		End Sub

		#End Region

		#Region " DeliveryOrderLineGrid Events  "

		' RowDoubleClick
		Friend Sub DeliveryOrderLineGrid_RowDoubleClick(Sender As Object, row As GridRow)

			Dim screenFields As Fields = Me._cfg.Fields

			' Same double-click rule, forwarding to the delivery order line edit case.
			If Fields.DeliveryOrderLineGrid_Columns.EditDeliveryOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.DeliveryOrderLineGrid_Columns.EditDeliveryOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Denied AndAlso Not Fields.DeliveryOrderLineGrid_Columns.EditDeliveryOrderLineButton.IsDataAction AndAlso Not Fields.DeliveryOrderLineGrid_Columns.EditDeliveryOrderLineButton.ControlPermissions.IsModal) Then
				Me.DeliveryOrderLineGrid_ButtonClick(Sender, "DELIVERYORDERLINEGRID_EDITDELIVERYORDERLINEBUTTON", row)
			End If

		End Sub

		#End Region


		#Region " PurchaseOrderCreditLineGrid Events  "

		' RowDoubleClick
		Friend Sub PurchaseOrderCreditLineGrid_RowDoubleClick(Sender As Object, row As GridRow)

			Dim screenFields As Fields = Me._cfg.Fields

			' Same double-click rule for credit lines, forwarding to their edit case.
			If Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Denied AndAlso Not Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.IsDataAction AndAlso Not Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.IsModal) Then
				Me.PurchaseOrderCreditLineGrid_ButtonClick(Sender, "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON", row)
			End If

		End Sub
		#End Region

		#End Region

		#Region " Control Events "

		''' <summary>
		''' Filter change on the deliveries tab. The cached grid data is dropped while the tally is
		''' raised, so any refresh fired during that step is ignored; then one explicit refresh
		''' runs.
		''' </summary>
		Public Sub PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With Me._cfg.Fields

					' Keep Increment and Decrement balanced, since
					' RefreshGrids_PurchaseOrderLine_DeliveryTab exits while the tally has events.
					Me._cfg.TabFilterEventTally.Increment()
					' Clearing the cached item means the refresh below cannot reuse the data
					' loaded for the old filter value.
					PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = Nothing
					Me._cfg.TabFilterEventTally.Decrement()

					' By the time this call runs the tally is back down, so this is the refresh
					' that actually evaluates the filters.
					Me._cfg.BusinessLogic.RefreshGrids_PurchaseOrderLine_DeliveryTab(sender, e)

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub


		''' <summary>
		''' A note edit marks the screen dirty and re-evaluates the main permissions. The first
		''' change moves the screen into modal mode and reveals the main save button when the header
		''' is valid.
		''' </summary>
		Public Sub AdminNoteTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With Me._cfg.Fields

					'Place code here to complete any processing required when a value on the screen has changed.

					Me._cfg.DataBinder.IsDirty = True
					' The permission refresh reads the dirty flag set just above, so the order of
					' these two lines matters.
					Me.Main_RefreshControlPermissions(UserInteractionType.Change)

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub


		''' <summary>
		''' Date edits follow the same dirty-then-permissions path as the note boxes.
		''' </summary>
		Public Sub ScheduledDeliveryDateDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With Me._cfg.Fields

					'Place code here to complete any processing required when a value on the screen has changed.

					Me._cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Change)

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub


		''' <summary>
		''' Supplier note edits use the same path as the admin note.
		''' </summary>
		Public Sub SupplierNoteTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With Me._cfg.Fields

					'Place code here to complete any processing required when a value on the screen has changed.

					Me._cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(UserInteractionType.Change)

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub

		#End Region

		#Region " RefreshControlPermissions "

		#Region " Main_RefreshControlPermissions "

		' Handles: Screen IsDirty
		' Handles: Main SaveButton Permissions
		Public Overloads Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			' On IsDirty Change Set Modal Mode

			Dim modalPermissionType As PermissionType
			' While dirty, the surrounding navigation is only Denied, but the order's action
			' buttons get the stronger Invisible and disappear until the edit is saved or
			' cancelled.
			Dim dominantModalPermissionType As PermissionType
			' Modal mode is switched only when the dirty flag differs from the last call, as
			' tracked in Main_RefreshControlPermissions_PreviousIsDirty. The save and cancel
			' buttons are recomputed on every call.
			With Me._cfg.Fields

				' Only the binder's dirty flag counts here; line grid edits are handled by the
				' line tab method.
				Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
				Dim saveButtonEnabled As Boolean = True

				' Save availability comes from Main_IsValid on every call, whether or not the
				' modal state changed.
				If Not Me.Main_IsValid() Then saveButtonEnabled = False

				' Example: on the first keystroke, previous False and current True switch modal
				' mode on; further keystrokes see True against True and skip this block.
				If isDirty <> Main_RefreshControlPermissions_PreviousIsDirty Then

					' The stored value is updated before anything else, so a repeated call with
					' the same dirty state skips this block.
					Main_RefreshControlPermissions_PreviousIsDirty = isDirty
					' The main form's modal flag is shared with the line tab method, which also
					' writes it; whichever of the two runs last sets it.
					App.MainForm.IsModal = isDirty

					' Clean switches everything back to Enabled, reversing the dirty case.
					If isDirty Then

						modalPermissionType = PermissionType.Denied
						dominantModalPermissionType = PermissionType.Invisible

					Else

						modalPermissionType = PermissionType.Enabled
						dominantModalPermissionType = PermissionType.Enabled

					End If

					' Other open screens and both menus are set to the same permission type as the
					' tabs.
					Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
					Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					' The Main tab is excluded, so the user can keep editing it while every other
					' tab is set to the modal permission.
					Me.SetScreenTabModalPermissionType("Main", modalPermissionType)


					' These are the header action buttons; each one opens a dialog, another screen
					' or a status change.
					.AddPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.CancelPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.PendingPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.EditPurchaseOrder_ProcessButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.Main_EditSalesOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.Main_EditPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.Main_EditBondedPickListButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType

				End If

				' Example: the screen is dirty but no supplier is chosen, so Save stays Invisible
				' until Main_IsValid passes.
				If isDirty AndAlso saveButtonEnabled Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
				' Cancel stays visible on a new order even when it is clean, so the user can close
				' the screen without saving.
				If isDirty OrElse .PurchaseOrderID Is Nothing Then
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If

			End With

		End Sub
		''' <summary>
		''' Last dirty value seen by Main_RefreshControlPermissions. It starts False, so the first
		''' call on a clean screen does not enter the modal block.
		''' </summary>
		Private Main_RefreshControlPermissions_PreviousIsDirty As Boolean

		#End Region

		#Region " PurchaseOrderLine_RefreshControlPermissions "

		' Handles: Screen IsDirty
		' Handles: Line Grid IsDirty
		' Handles: PurchaseOrderLineSave Button Permissions
		Public Overloads Sub PurchaseOrderLine_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			'On IsDirty Change Set Modal Mode

			Dim modalPermissionType As PermissionType
			Dim dominantModalPermissionType As PermissionType

			' Line tab version of the same rule. It counts as dirty when either the binder or the
			' line grid is dirty, and keeps its own previous-dirty field, so the two methods
			' detect transitions independently.
			With Me._cfg.Fields

				Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
				' Marking or removing a row sets the grid dirty without touching the binder, which
				' is why both flags are checked.
				If Me._cfg.Fields.PurchaseOrderLineGrid.IsDirty Then isDirty = True
				Dim saveButtonEnabled As Boolean = True
				' Line save needs the grid as a whole to pass PurchaseOrderLineGrid_IsValid.
				If Not Me.PurchaseOrderLineGrid_IsValid Then saveButtonEnabled = False

				If isDirty <> PurchaseOrderLine_RefreshControlPermissions_PreviousIsDirty Then

					PurchaseOrderLine_RefreshControlPermissions_PreviousIsDirty = isDirty
					' Writes the same shared modal flag as the main method.
					App.MainForm.IsModal = isDirty

					If isDirty Then

						modalPermissionType = PermissionType.Denied
						dominantModalPermissionType = PermissionType.Invisible

					Else

						modalPermissionType = PermissionType.Enabled
						dominantModalPermissionType = PermissionType.Enabled

					End If

					Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
					Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
					' The line tab stays usable; every other tab is set to the modal permission.
					Me.SetScreenTabModalPermissionType("PurchaseOrderLine", modalPermissionType)

					.AddPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.CancelPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.PendingPurchaseOrderButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.EditPurchaseOrder_ProcessButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType

					.PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ModalPermissionType = dominantModalPermissionType
					' Row edit buttons get the milder modalPermissionType, Denied while dirty,
					' whereas the add-line button is hidden.
					Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.ModalPermissionType = modalPermissionType
				End If

				' Save shows only when there is something to save and every row passes validation.
				If isDirty AndAlso saveButtonEnabled Then
					.PurchaseOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.PurchaseOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
				' Same new-order rule as the main cancel button.
				If isDirty OrElse .PurchaseOrderID Is Nothing Then
					.PurchaseOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.PurchaseOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
				' The grid re-applies its permissions after the modal and save changes above.
				.PurchaseOrderLineGrid.ApplyPermissionType()

			End With

		End Sub
		''' <summary>
		''' Previous dirty value for the line tab only, independent of the main tab's flag.
		''' </summary>
		Private PurchaseOrderLine_RefreshControlPermissions_PreviousIsDirty As Boolean

		''' <summary>
		''' Sets every screen tab except the named one. The names must match the tab strings used
		''' elsewhere in this class, so a new tab needs its own branch here.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

			With Me._cfg.Fields

				' Unknown names exclude nothing, so every tab gets the permission.
				If excludeScreenTab <> "Main" Then
					.MainTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "PurchaseOrderLine" Then
					.PurchaseOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "DeliveryOrderLine" Then
					.DeliveryOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "PurchaseOrderLine_Delivery" Then
					.PurchaseOrderLine_DeliveryTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "PurchaseOrderCreditLine" Then
					.PurchaseOrderCreditLineTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "SupplierInvoiceReconciliation" Then
					.SupplierInvoiceReconciliationTab.ControlPermissions.ModalPermissionType = permissionType
				End If

				If excludeScreenTab <> "PurchaseOrderReport" Then
					.PurchaseOrderReportTab.ControlPermissions.ModalPermissionType = permissionType
				End If

			End With

		End Sub

		#End Region

		#End Region

		#Region " IsValid "

		''' <summary>
		''' Mandatory fields for the main save are currency, purchaser, supplier, exchange rate and
		''' scheduled delivery date. The first missing one returns False, and nothing else is
		''' checked.
		''' </summary>
		Public Function Main_IsValid() As Boolean

			#If DEBUG Then
			System.Diagnostics.Debug.Print("IVV:Main_IsValid")
			#End If

			With Me._cfg.Fields

				'Mandatory Data Entry Validation

				If Not .CurrencyID.HasValue Then
					Return False
				End If

				If Not .PurchaseByUID.HasValue Then
					Return False
				End If

				If Not .SupplierID.HasValue Then
					Return False
				End If

				'supplier and currency need to have an exchange rate first
				If .ExchangeRateTextBox.Value Is Nothing Then
					Return False
				End If

				' The date picker's value is nullable, so an empty picker fails even though the
				' control exists.
				If Not .ScheduledDeliveryDateDatePicker.Value.HasValue Then
					Return False
				End If

			End With

			' Reached only when all five mandatory values are present.
			Return True

		End Function

		''' <summary>
		''' Grid-level validity for the line save. A hidden grid or one without data counts as
		''' valid. Otherwise a stored ISVALID of False fails the grid; when no row fails and the
		''' grid is dirty, the current row is checked live.
		''' </summary>
		Public Function PurchaseOrderLineGrid_IsValid() As Boolean

			#If DEBUG Then
			System.Diagnostics.Debug.Print("IVV:PurchaseOrderLineGrid_IsValid")
			#End If

			With Me._cfg.Fields

				' An invisible grid cannot be edited, so it never blocks the save.
				If .PurchaseOrderLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Invisible OrElse .PurchaseOrderLineGrid.Data Is Nothing Then
					Return True
				End If

				' Reads the flag written by PurchaseOrderLineGrid_GridChanged, so a row's stored
				' validity only changes when that handler runs for it.
				Dim isValidHasErrors As Boolean = .PurchaseOrderLineGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName))
				If Not isValidHasErrors AndAlso .PurchaseOrderLineGrid.IsDirty Then
					' Example: three rows marked valid and a dirty grid give whatever
					' PurchaseOrderLineGrid_RowIsValid returns for the current row.
					Return Me.PurchaseOrderLineGrid_RowIsValid(.PurchaseOrderLineGrid.CurrentRow(True))
				Else
					' With any stored failure the grid fails without checking the current row.
					Return Not isValidHasErrors
				End If

			End With

		End Function

		''' <summary>
		''' Per-row validity, used when a row changes and when the grid checks its current row.
		''' </summary>
		Public Function PurchaseOrderLineGrid_RowIsValid(ByVal row As GridRow) As Boolean

			#If DEBUG Then
			System.Diagnostics.Debug.Print("IVV:PurchaseOrderLineGrid_RowIsValid")
			#End If

			With Me._cfg.Fields

				' A missing row fails, which makes PurchaseOrderLineGrid_IsValid false when a
				' dirty grid has no current row.
				If row Is Nothing Then Return False

				' Rows marked deleted return True straight away; every other non-null row also
				' returns True below.
				If CType(row.ValidationValue(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED), Boolean) Then Return True

				Return True

			End With

		End Function

		#End Region

		#Region " PRIVATE GetState "

		''' <summary>
		''' Builds a State from the loaded fields. The arguments are positional, so their order must
		''' match the State constructor. ID-based flags test HasValue, while status flags use
		''' ExactMatch against True or False on the nullable fields.
		''' </summary>
		Protected Function GetState() As State

			With Me._cfg.Fields

				' A new order has no PurchaseOrderID, which makes the first argument True and the
				' second False.
				Return New State(Not .PurchaseOrderID.HasValue,
										  .PurchaseOrderID.HasValue,
										  Not .DutyOnlyPurchaseOrderID.HasValue,
										  GeneralHelpers.ExactMatch(.HasLineItems, False),
										  GeneralHelpers.ExactMatch(.HasRelatedBondedPickList, False),
										  Not .RelatedSalesOrderID.HasValue,
										  GeneralHelpers.ExactMatch(.IsCancelled, True),
										  GeneralHelpers.ExactMatch(.IsConfirmed, True),
										  GeneralHelpers.ExactMatch(.IsDelivered, True),
										  GeneralHelpers.ExactMatch(.IsConfirmed, False),
										  GeneralHelpers.ExactMatch(.IsConfirmed, False) AndAlso GeneralHelpers.ExactMatch(.IsPending, False),
										  GeneralHelpers.ExactMatch(.IsPending, True),
										  GeneralHelpers.ExactMatch(.OrderStatusID, 10))

			End With

		End Function

		#End Region

		#Region " RefreshState "

		''' <summary>
		''' Recomputes _currentState and reapplies every state permission on the screen. Each
		''' control goes through ResetState, then State rules that only set Denied or Invisible,
		''' then ApplyPermissionType. A control that matches no rule keeps its reset permission.
		''' </summary>
		Public Sub RefreshState()

			Try

				' Skipped during a screen-wide tab filter refresh, the same guard used by the
				' deliveries tab.
				If Me._cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

				With Me._cfg.Fields

					' Stored so that CurrentState reflects this pass.
					Me._currentState = Me.GetState()

					' Reset State
					.MainTab.ControlPermissions.ResetState()
					' Every tab is reset before any rule runs, so a tab hidden for an earlier
					' status can reappear.
					.PurchaseOrderLineTab.ControlPermissions.ResetState()
					.DeliveryOrderLineTab.ControlPermissions.ResetState()
					.PurchaseOrderLine_DeliveryTab.ControlPermissions.ResetState()
					.PurchaseOrderCreditLineTab.ControlPermissions.ResetState()
					.SupplierInvoiceReconciliationTab.ControlPermissions.ResetState()
					.PurchaseOrderReportTab.ControlPermissions.ResetState()

					' The line save button is reset and applied only while the line tab is
					' selected.
					If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .PurchaseOrderLineTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .PurchaseOrderLineSaveButton.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .DeliveryOrderLineTab.Name Then .DeliveryOrderLineTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then .PurchaseOrderLine_DeliveryTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then .PurchaseOrderCreditLineTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .SupplierInvoiceReconciliationTab.Name Then .SupplierInvoiceReconciliationTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .PurchaseOrderReportTab.Name Then .PurchaseOrderReportTab.ControlPermissions.ResetState()

					' Controls not reset here keep whatever state permission they had before.
					.ScheduledDeliveryDateDatePicker.ControlPermissions.ResetState()
					.SupplierNoteTextBox.ControlPermissions.ResetState()
					.AddPurchaseOrderButton.ControlPermissions.ResetState()
					.CancelPurchaseOrderButton.ControlPermissions.ResetState()
					.PendingPurchaseOrderButton.ControlPermissions.ResetState()
					.EditPurchaseOrder_ProcessButton.ControlPermissions.ResetState()
					.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.ResetState()
					.Main_EditSalesOrderButton.ControlPermissions.ResetState()
					.Main_EditPurchaseOrderButton.ControlPermissions.ResetState()
					.Main_EditBondedPickListButton.ControlPermissions.ResetState()
					.PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ResetState()
					.DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.ResetState()

					#Region " State Logic "

					' Example: a delivered order denies the scheduled date, while a confirmed
					' order still allows the date but denies the supplier note.
					If Me._currentState.IsCancelled Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Denied
					If Me._currentState.IsDelivered Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Denied
					If Me._currentState.OrderStatusID_Invoiced Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Denied

					' The supplier note follows different statuses from the date: cancelled or
					' confirmed, not delivered or invoiced.
					If Me._currentState.IsCancelled Then .SupplierNoteTextBox.ControlPermissions.StatePermissionType = PermissionType.Denied
					If Me._currentState.IsConfirmed Then .SupplierNoteTextBox.ControlPermissions.StatePermissionType = PermissionType.Denied

					' In the Add state every tab except Main is hidden. If the user is on a tab
					' being hidden, the default tab is selected so the view does not stay on an
					' invisible tab.
					If Me._currentState.Add Then
						.PurchaseOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						' The tab switch happens before the permissions are applied at the end of
						' this method.
						If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .Tabs.SelectDefaultTab()
						If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .PurchaseOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If

					If Me._currentState.Add Then
						.DeliveryOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .DeliveryOrderLineTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.Add Then
						.PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.Add Then
						.PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.Add Then
						.SupplierInvoiceReconciliationTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .SupplierInvoiceReconciliationTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.Add Then
						.PurchaseOrderReportTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderReportTab.Name Then .Tabs.SelectDefaultTab()
					End If

					' A cancelled order also hides deliveries, credit requests and supplier
					' invoices, while lines, delivery order lines and the report stay.
					If Me._currentState.IsCancelled Then
						.PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.IsCancelled Then
						.PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.IsCancelled Then
						.SupplierInvoiceReconciliationTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .SupplierInvoiceReconciliationTab.Name Then .Tabs.SelectDefaultTab()
					End If

					' An order that is neither pending nor confirmed hides the same three tabs as
					' a cancelled one.
					If Me._currentState.IsNotPendingAndIsNotConfirmed Then
						.PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.IsNotPendingAndIsNotConfirmed Then
						.PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then .Tabs.SelectDefaultTab()
					End If

					If Me._currentState.IsNotPendingAndIsNotConfirmed Then
						.SupplierInvoiceReconciliationTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
						If .Tabs.SelectedTab = .SupplierInvoiceReconciliationTab.Name Then .Tabs.SelectDefaultTab()
					End If

					' Action buttons can only be hidden by these rules. Example: a pending,
					' uninvoiced order with lines keeps Pending, Process and Cancel, but both
					' add-line buttons are hidden.
					If Me._currentState.Add Then .AddPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.Add Then .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsCancelled Then .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					If Me._currentState.Add Then .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					' The pending toggle needs at least one line item.
					If Me._currentState.HasNoLineItems Then .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsCancelled Then .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsConfirmed Then .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Process is offered only for pending or confirmed orders with lines that are
					' neither cancelled nor in the invoiced status.
					If Me._currentState.Add Then .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.HasNoLineItems Then .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsCancelled Then .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsNotPendingAndIsNotConfirmed Then .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.OrderStatusID_Invoiced Then .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Delivery check-in appears only for confirmed orders that are not cancelled
					' and not yet delivered.
					If Me._currentState.Add Then .EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsCancelled Then .EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsDelivered Then .EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsNotConfirmed Then .EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Each link button follows the presence of its linked record.
					If Me._currentState.HasNoRelatedSalesOrderID Then .Main_EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.HasNoDutyOnlyPurchaseOrderID Then .Main_EditPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.HasNoRelatedBondedPickList Then .Main_EditBondedPickListButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Lines can be added only while the order is not cancelled, confirmed or
					' pending.
					If Me._currentState.IsCancelled Then .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsConfirmed Then .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsPending Then .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					If Me._currentState.IsCancelled Then .DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsConfirmed Then .DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If Me._currentState.IsPending Then .DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Invisible


					#End Region

					' Apply All Permissions

					.ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
					' Applying comes after all rules, so when several rules hit one control, the
					' last value set is the one applied.
					.SupplierNoteTextBox.ControlPermissions.ApplyPermissionType()
					.AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
					.CancelPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
					.PendingPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
					.EditPurchaseOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
					.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.ApplyPermissionType()
					.Main_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.Main_EditPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
					.Main_EditBondedPickListButton.ControlPermissions.ApplyPermissionType()
					.PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ApplyPermissionType()
					.DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.ApplyPermissionType()

					' Tabs are applied after the buttons, including any tab hidden by the rules
					' above.
					.MainTab.ControlPermissions.ApplyPermissionType()
					.PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
					.DeliveryOrderLineTab.ControlPermissions.ApplyPermissionType()
					.PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
					.PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
					.SupplierInvoiceReconciliationTab.ControlPermissions.ApplyPermissionType()
					.PurchaseOrderReportTab.ControlPermissions.ApplyPermissionType()
					' The selected tab's line save button is applied only here, matching its reset
					' above.
					If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then .PurchaseOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .DeliveryOrderLineTab.Name Then .DeliveryOrderLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then .PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then .PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SupplierInvoiceReconciliationTab.Name Then .SupplierInvoiceReconciliationTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .PurchaseOrderReportTab.Name Then .PurchaseOrderReportTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex1 As ScreenDataException
				Me._cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypeEnum.Default, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
			End Try

		End Sub

		#End Region

		#Region " Save "

		''' <summary>
		''' Main save runs in steps. It checks that the button is Enabled (Alt-S relies on this),
		''' runs pre-save validation that can stop the save, saves, recalculates totals and reloads.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Dim isDirty As Boolean = True
			Dim isSuccess As Boolean = True
			Dim isPostSave As Boolean = False

			With Me._cfg.Fields

				' A hidden or denied save button makes a keyboard or direct call do nothing.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

				'1. Pre Save
				If Not Me._cfg.DataBinder.Main_PreSave() Then
					' A failed pre-save leaves the screen as it is, still dirty.
					Exit Sub
				End If

				'2. Save
				isDirty = Me._cfg.DataBinder.Main_Save()
				' The value returned by Main_Save drives both the post-save totals and the reload;
				' False skips both.
				If isDirty Then isPostSave = True

				'3. Post Save

				If isPostSave Then Me._cfg.BusinessLogic.Main_PostSave()

				'4. Refresh
				If isDirty And isSuccess Then Me._cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Line grid save that allows partial success. Post-save totals run when the grid reports
		''' partial success, and the screen reloads fully only when the whole save succeeded;
		''' otherwise only the grid reloads and the error message is shown.
		''' </summary>
		Public Sub PurchaseOrderLineSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Dim isDirty As Boolean = True
			Dim isSuccess As Boolean = True
			Dim isPostSave As Boolean = False

			With Me._cfg.Fields

				If .PurchaseOrderLineSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

				'1. Save & Post Save Processing - handle partial success
				If isDirty Then
					' isDirty and isSuccess start True, so the grid save always runs once the
					' button is Enabled.
					If isSuccess Then isSuccess = Me._cfg.DataBinder.PurchaseOrderLineGrid_Save()
					' Partial success still changed stored lines, so the totals must be
					' recalculated.
					If .PurchaseOrderLineGrid.IsPartialSuccess Then isPostSave = True
					' Failed rows keep their error text for the error icon in
					' PurchaseOrderLineGrid_RowClick.
					If .PurchaseOrderLineGrid.HasError Then
						' Example: ErrorCount 2 gives "2 record(s) could not be saved…", which is
						' shown after the grid reloads.
						.PurchaseOrderLineGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .PurchaseOrderLineGrid.ErrorCount)
					Else
						.PurchaseOrderLineGrid.SaveErrorMessage = Nothing
					End If
				End If

				' Totals run before the refresh, so the reload shows the recalculated amounts.
				If isPostSave Then Me._cfg.BusinessLogic.PurchaseOrderLine_PostSave()

				'2. Refresh
				If isDirty And isSuccess Then
					' A full reload on success also re-runs RefreshState and the tab captions.
					Me._cfg.Refresh()
				Else
					' On failure only the line grid is reloaded, not the whole screen.
					If isDirty Then
						Me._cfg.DataBinder.Refresh_PurchaseOrderLineGrid()
						If .PurchaseOrderLineGrid.HasError Then
							CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.PurchaseOrderLineGrid.SaveErrorMessage)
						End If
					End If
				End If

			End With

		End Sub

		#End Region

		#Region " Cancel "

		''' <summary>
		''' Cancel for either tab. A new order has nothing to reload, so its dirty flag is cleared,
		''' the permissions are refreshed and the screen closes. An existing order is reloaded.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With Me._cfg.Fields

				If Not .PurchaseOrderID.HasValue Then

					' Clearing dirty before the permission refresh turns it into a True-to-False
					' transition, which releases the modal lock on the main form before the screen
					' closes.
					Me._cfg.DataBinder.IsDirty = False
					Me.Main_RefreshControlPermissions(UserInteractionType.Cancel)
					' Closing without the step above would leave the main form's modal flag set by
					' this screen.
					Base.App.MainForm.CloseScreen(Me._cfg)

				Else

					' For a stored order, the reload resets the fields from the stored record.
					Me._cfg.Refresh()

				End If

			End With

		End Sub

		#End Region

		#Region " Grid LostFocus  "

		''' <summary>
		''' When focus leaves an invalid line grid, a half-entered new row is removed; stored rows
		''' stay for the user to fix.
		''' </summary>
		Friend Sub PurchaseOrderLineGrid_Leave(sender As Object, e As System.EventArgs)

			With Me._cfg.Fields

				' A valid grid or a grid with no current row is left untouched.
				If Not Me.PurchaseOrderLineGrid_IsValid AndAlso .PurchaseOrderLineGrid.CurrentRow IsNot Nothing Then
					If .PurchaseOrderLineGrid.CurrentRow.IsNewRow Then
						.PurchaseOrderLineGrid.DeleteCurrentRow()
					End If
				End If

			End With

		End Sub

		#End Region

		#Region " Apply Traffic Light "

		''' <summary>
		''' Colours the order status box from TrafficLightID. Without an ID it keeps the default
		''' foreground and the helper's background for the value 12.
		''' </summary>
		Friend Sub ApplyTrafficLight()

			With Me._cfg.Fields

				' Resetting first means a record whose traffic light becomes null does not keep
				' the previous colour.
				.OrderStatusNameTextBox.ForeColor = Nothing
				.OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

				If .TrafficLightID.HasValue Then
					.OrderStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(CType(.TrafficLightID, Integer))
					.OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(CType(.TrafficLightID, Integer))
				End If

				' The colours take effect when the box's permissions are reapplied.
				.OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		#End Region

		#Region " Apply Tab Count "

		''' <summary>
		''' Sets the tab captions. A new order shows plain captions, while an existing one appends
		''' counts read from SCREENDATA's cached item.
		''' </summary>
		Friend Sub ApplyTabCount()

			With Me._cfg.Fields

				If .PurchaseOrderID Is Nothing Then
					.Tabs.SetCaption("PurchaseOrderLine", "Purchase Order Lines (F3)")
					.Tabs.SetCaption("DeliveryOrderLine", "Delivery Order Lines")
					.Tabs.SetCaption("PurchaseOrderLine_Delivery", "Deliveries")
					.Tabs.SetCaption("PurchaseOrderCreditLine", "Credit Requests (F4)")
					.Tabs.SetCaption("SupplierInvoiceReconciliation", "Supplier Invoices")
				Else
					' The counts come from the cached header item, so they change only when that
					' item is reloaded.
					.Tabs.SetCaption("PurchaseOrderLine", "Purchase Order Lines (F3) (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERLINECOUNT) & ")")
					.Tabs.SetCaption("DeliveryOrderLine", "Delivery Order Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.COUNTDELIVERYORDERLINE) & ")")
					' The Deliveries count uses the same line count as the Purchase Order Lines
					' tab.
					.Tabs.SetCaption("PurchaseOrderLine_Delivery", "Deliveries (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERLINECOUNT) & ")")
					.Tabs.SetCaption("PurchaseOrderCreditLine", "Credit Requests (F4) (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERCREDITLINECOUNT) & ")")
					.Tabs.SetCaption("SupplierInvoiceReconciliation", "Supplier Invoices (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERINVOICERECONCILIATIONCOUNT) & ")")
				End If

			End With

		End Sub

		#End Region

		#Region " Additional Business Logic Methods "

		''' <summary>
		''' Cancels the order after a Yes/No confirmation, then recalculates order and line totals.
		''' Each procedure runs whatever the previous one returned. Failures are shown, logged only
		''' when they are not validation errors, and make the result False; after confirmation the
		''' screen always reloads.
		''' </summary>
		Friend Overloads Function CancelPurchaseOrder() As Boolean

			With Me._cfg.Fields

				Dim ShowMessage As String = "Are you sure you want to cancel this Purchase Order?"
				' Answering No returns False before any procedure runs and without a reload.
				If Not String.IsNullOrEmpty(ShowMessage) AndAlso CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(ShowMessage) = DialogResult.No Then Return False


				Dim result As ProcResult
				Dim success As Boolean = True

				' Example: cancel fails with a validation error. The message is shown without
				' logging, the totals still run, and False is returned.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Cancel.Execute(.PurchaseOrderID)

				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' Order totals are recalculated before line totals here, the reverse of
				' PurchaseOrderLine_PostSave.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)

				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)

				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' The reload runs even after a failed procedure, so the screen shows whatever was
				' stored.
				Me._cfg.Refresh()

				Return success

			End With

		End Function

		''' <summary>
		''' Post-save totals for the header, using the ID that the save filled in.
		''' </summary>
		Friend Function Main_PostSave() As Boolean

			With Me._cfg.Fields

				' A missing ID after save is shown to the user and no totals are run.
				If .PurchaseOrderID Is Nothing Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field PurchaseOrderID is NULL")
					Return False
				End If

				Dim success As Boolean = True
				Dim result As ProcResult
				' Failures follow the same rule as elsewhere: logged unless they are validation
				' errors, always shown, result False.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				Return success

			End With

		End Function

		''' <summary>
		''' Switches the pending status: SetAsPending when the order is not pending, ReOpen when it
		''' is, then order totals and a reload.
		''' </summary>
		Friend Function PendingPurchaseOrder() As Boolean

			With Me._cfg.Fields

				Dim result As ProcResult

				Dim success As Boolean = True


				' Both branches test field values loaded before any procedure runs; they do not
				' change until the reload at the end.
				If .IsNotPending Then

					result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_SetAsPending.Execute(.PurchaseOrderID)

					If Not result.Success Then
						success = False
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
					End If

				End If

				' With valid flags, as the button handler requires, only one of the two branches
				' runs.
				If .IsPending Then

					result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_ReOpen.Execute(.PurchaseOrderID)

					If Not result.Success Then
						success = False
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
					End If

				End If

				' Totals run after either branch, even if that branch failed.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)

				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' The reload also re-runs RefreshState, which shows or hides the pending button
				' and the add-line buttons for the new status.
				Me._cfg.Refresh()

				Return success

			End With

		End Function

		''' <summary>
		''' After a line save, line totals are recalculated before order totals, and both run even
		''' if the first fails.
		''' </summary>
		Friend Function PurchaseOrderLine_PostSave() As Boolean

			With Me._cfg.Fields

				Dim result As ProcResult

				Dim success As Boolean = True

				' Keyed by the order ID, not by the rows that were saved.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' Each failure is reported separately, so the user can see up to two messages.
				result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				Return success

			End With

		End Function

		#End Region

	End Class

End Namespace
