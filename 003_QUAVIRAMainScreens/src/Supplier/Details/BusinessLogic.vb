' Supplier record screen logic for a screen with Main, Contact and ContactLog tabs: it reacts to
' field edits, dialog results, grid events and keyboard shortcuts, and drives saving, cancelling,
' deleting and tab captions. Every member works through the shared _cfg, reading values from its
' Fields, marking edits on its DataBinder and reloading the screen with Refresh. Field edits set
' DataBinder.IsDirty and then call Main_RefreshControlPermissions, which reads that flag; this
' order is what shows Save and locks the rest of the application while edits are pending.
' RefreshState turns the record into an add-or-edit State and hides or locks controls to match.
' The two _isModal fields remember the last dirty state applied, so the application-wide lock is
' only switched when that state flips.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers

Namespace Supplier.Details
''' <summary>
''' Holds no field values of its own; all screen data lives in the configuration object supplied to
''' the constructor, and this class only reads and changes it.
''' </summary>
Public Class BusinessLogic

#Region " Variables "

	''' <summary>
	''' Screen configuration set once in the constructor; every handler reaches Fields, DataBinder,
	''' Refresh and the abort flag through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Written only by RefreshState. It stays Nothing until RefreshState first runs.
	''' </summary>
	Private _currentState As State

#End Region

#Region " Properties "

	''' <summary>
	''' Returns the state computed by the most recent RefreshState call, or Nothing before the first
	''' call.
	''' </summary>
	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

#End Region

#Region " Constructor "

	''' <summary>
	''' Only stores the configuration. RefreshState must run before CurrentState holds a value.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#End Region

#Region "Event Handlers"

	''' <summary>
	''' Reloads the whole screen on every tab switch, whichever tab was chosen.
	''' </summary>
	Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
		_cfg.Refresh()
	End Sub

	''' <summary>
	''' Opens the address editor on the current MainAddressID and, unless the dialog was cancelled,
	''' adopts the returned AddressID. The new ID is set before MainAddressID_TextChanged is called,
	''' because that handler fills the six address boxes from the ID. The screen is then marked
	''' dirty and the Main permissions are recomputed, so Save and the modal lock appear exactly as
	''' they would after a typed change.
	''' </summary>
	Public Sub MAIN_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim res = App.MainForm.OpenDialog(GetType(Screens.Address.Editor.Configuration), _
												New Screens.Address.Editor.SpawnParameters() With _
												{.AddressID = _cfg.Fields.MainAddressID})
			' This cast runs before the Cancel check, so it is evaluated even for a cancelled
			' dialog; only the guarded branch below reads addressFields.
			Dim addressFields = DirectCast(res.Fields, Screens.Address.Editor.Fields)
			If res.Result <> DialogResult.Cancel Then
				.MainAddressID = addressFields.AddressID
				_cfg.BusinessLogic.MainAddressID_TextChanged(sender, e)
				_cfg.DataBinder.IsDirty = True
				_cfg.BusinessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End If
		End With
	End Sub

	''' <summary>
	''' Opens the contact editor for this client and supplier. The screen reloads only when it holds
	''' no unsaved edits, so a reload cannot wipe pending Main changes. A reload also happens after
	''' a cancelled dialog if the result reports row-version validation.
	''' </summary>
	Public Sub CONTACT_ADDCONTACT_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim res = App.MainForm.OpenDialog(GetType(Screens.Contact_Supplier.Editor.Configuration), _
												New Screens.Contact_Supplier.Editor.SpawnParameters() With _
												{.ClientID = _cfg.Fields.ClientID, .SupplierID = _cfg.Fields.SupplierID})
			If Not _cfg.DataBinder.IsDirty Then
				If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
					_cfg.Refresh()
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Same flow as adding a contact, but the contact-log editor needs only the SupplierID.
	''' </summary>
	Public Sub CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim res = App.MainForm.OpenDialog(GetType(Screens.ContactLog_Supplier.Editor.Configuration), _
												New Screens.ContactLog_Supplier.Editor.SpawnParameters() With _
												{.SupplierID = _cfg.Fields.SupplierID})
			If Not _cfg.DataBinder.IsDirty Then
				If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
					_cfg.Refresh()
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Keyboard shortcuts. F7 and F8 move focus backwards and forwards. F12 and F11 only move focus
	''' to the current tab's Save or Cancel button. Alt+S and Alt+C also run the matching click, but
	''' only when that button's current permission is Enabled. The ElseIf chain means only the first
	''' matching key branch runs. Only the Main and Contact tabs are checked, so on the ContactLog
	''' tab the save and cancel shortcuts do nothing.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					If .Fields.Tabs.SelectedTab = "Main" Then
						_cfg.Fields.MainSaveButton.Select()
					End If
					If .Fields.Tabs.SelectedTab = "Contact" Then
						_cfg.Fields.ContactSaveButton.Select()
					End If
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					If .Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
						.Fields.ContactSaveButton.Select()
						.BusinessLogic.ContactSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					If .Fields.Tabs.SelectedTab = "Main" Then
						_cfg.Fields.MainCancelButton.Select()
					End If
					If .Fields.Tabs.SelectedTab = "Contact" Then
						_cfg.Fields.ContactCancelButton.Select()
					End If
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					' Both tabs' cancel buttons lead to the same CancelButton_Click, which does
					' not depend on which tab is active.
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					If .Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
						.Fields.ContactCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			' The Finally runs whether or not a catch ran, so the critical-error report fires
			' whenever the abort flag is set on exit, including when a call made inside the Try
			' set it.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "KeyDown")
			End If
		End Try
	End Sub

	''' <summary>
	''' Initialises the contact grid the first time only. It then reloads rows when the screen is
	''' not yet initialised, the grid has unsaved edits, or ContactGrid_DATA reports invalid;
	''' otherwise the existing rows are kept. After a reload the grid's dependency permission is set
	''' to Enabled.
	''' </summary>
	Public Sub RefreshGrids_ContactTab(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not _cfg.Fields.ContactGrid.IsInitialised Then
			_cfg.Fields.ContactGrid.Initialise()
		End If
		If Not _cfg.IsInitialised OrElse _cfg.Fields.ContactGrid.IsDirty OrElse Not ContactGrid_DATA.IsValid Then
			_cfg.DataBinder.Refresh_ContactGrid()
			_cfg.Fields.ContactGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
		End If
	End Sub

	''' <summary>
	''' Same lazy initialise-then-conditional-reload sequence as RefreshGrids_ContactTab, applied to
	''' the contact-log grid and ContactLogGrid_DATA.
	''' </summary>
	Public Sub RefreshGrids_ContactLogTab(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not _cfg.Fields.ContactLogGrid.IsInitialised Then
			_cfg.Fields.ContactLogGrid.Initialise()
		End If
		If Not _cfg.IsInitialised OrElse _cfg.Fields.ContactLogGrid.IsDirty OrElse Not ContactLogGrid_DATA.IsValid Then
			_cfg.DataBinder.Refresh_ContactLogGrid()
			_cfg.Fields.ContactLogGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
		End If
	End Sub

	''' <summary>
	''' Stores the row's validity in the ISVALID column so ContactGrid_IsValid can scan every row
	''' without re-checking it. A Nothing row skips the write, but Contact permissions are still
	''' recomputed for a mouse interaction on this grid.
	''' </summary>
	Public Sub ContactGrid_GridChanged(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		If row IsNot Nothing Then
			row.Value(Fields.ContactGrid_Columns.COLUMN_ISVALID) = ContactGrid_RowIsValid(row)
		End If
		Contact_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Mouse, _cfg.Fields.ContactGrid.Name)
	End Sub

	''' <summary>
	''' Records validity first, then keeps at most one PO contact and one key contact. When a row's
	''' IsPOContact (or IsKeyContact) becomes True, the flag is cleared on every other data row,
	''' matched by ContactID. Example: rows with ContactID 4, 7 and 9; ticking IsPOContact on 7 sets
	''' it False on 4 and 9 and leaves 7 ticked. Unticking a box changes no other rows.
	''' </summary>
	Public Sub ContactGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			ContactGrid_GridChanged(sender, row)
			If column Is Fields.ContactGrid_Columns.IsPOContact AndAlso CBool(row.Value(column)) Then
				For Each contactRow As DataRow In .ContactGrid.Data.Rows
					If contactRow.Field(Of Integer?)(DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
						contactRow.SetField(DAL.Silos.Contact.Fields.ISPOCONTACT, False)
					End If
				Next
			End If
			If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso CBool(row.Value(column)) Then
				For Each contactRow As DataRow In .ContactGrid.Data.Rows
					If contactRow.Field(Of Integer?)(DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
						contactRow.SetField(DAL.Silos.Contact.Fields.ISKEYCONTACT, False)
					End If
				Next
			End If
		End With
	End Sub

	''' <summary>
	''' Only the edit-contact button name is handled; other names fall through. A row with no
	''' ContactID returns early because the editor is opened on an existing ID. Unlike the add
	''' buttons, the reload after the dialog does not check for unsaved screen edits.
	''' </summary>
	Public Sub ContactGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "CONTACTGRID_EDITCONTACT_SUPPLIERBUTTON"
					If row.Value(Fields.ContactGrid_Columns.ContactID) Is Nothing Then Return
					Dim res = App.MainForm.OpenDialog(GetType(Screens.Contact_Supplier.Editor.Configuration), _
														New Screens.Contact_Supplier.Editor.SpawnParameters() With _
														{.ContactID = DirectCast(row.Value(Fields.ContactGrid_Columns.ContactID), Int32?)})

					If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
			End Select
		End With
	End Sub

	''' <summary>
	''' Contact-log counterpart of ContactGrid_ButtonClick, keyed on ContactLogID.
	''' </summary>
	Public Sub ContactLogGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"
					If row.Value(Fields.ContactLogGrid_Columns.ContactLogID) Is Nothing Then Return
					Dim res = App.MainForm.OpenDialog(GetType(Screens.ContactLog_Supplier.Editor.Configuration), _
														New Screens.ContactLog_Supplier.Editor.SpawnParameters() With _
														{.ContactLogID = DirectCast(row.Value(Fields.ContactLogGrid_Columns.ContactLogID), Int32?)})

					If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
			End Select
		End With
	End Sub

	''' <summary>
	''' Clicking the error-button cell of a row whose error flag is set shows that row's stored
	''' error text, or a fixed message when the text is empty. Clicks on other cells, or on rows
	''' without the flag, do nothing.
	''' </summary>
	Friend Sub ContactGrid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			If column.Equals(Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG)) Then
				If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
					WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT), False)
				Else
					WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Double-clicking a row runs the edit button's action when that button is Enabled. It also
	''' runs it when the button is Read, provided the button is not a data action and its
	''' permissions are not modal.
	''' </summary>
	Friend Sub ContactGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			If Fields.ContactGrid_Columns.EditContact_SupplierButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse _
				(Fields.ContactGrid_Columns.EditContact_SupplierButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Read AndAlso _
				Not Fields.ContactGrid_Columns.EditContact_SupplierButton.IsDataAction AndAlso Not Fields.ContactGrid_Columns.EditContact_SupplierButton.ControlPermissions.IsModal) Then
				ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACT_SUPPLIERBUTTON", row)
			End If
		End With
	End Sub

	''' <summary>
	''' Same double-click rule as the contact grid, applied to the edit-contact-log button.
	''' </summary>
	Friend Sub ContactLogGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			If Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse _
				(Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Read AndAlso _
				Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.IsDataAction AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.IsModal) Then
				ContactLogGrid_ButtonClick(sender, "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", row)
			End If
		End With
	End Sub

	''' <summary>
	''' Picks a client through the selector. Main_IsActive is True only for a new supplier, and no
	''' preselected ClientID is passed. The ID and display name are written while
	''' WFSV.IsSuppressEvents is True, so the selector's own change event does not fire halfway
	''' through. The change is then tested explicitly before ClientIDSelector_TextChanged is called.
	''' </summary>
	Public Sub ClientIDSelectorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim res = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), _
												New Screens.Client.Selector.SpawnParameters() With _
												{.Main_IsActive = _cfg.Fields.SupplierID Is Nothing, _
												.ClientID = CType(Nothing, Int32?)})
			If res.Result <> DialogResult.Cancel Then
				Dim oldClientID As Int32? = .ClientID
				WinForms.Settings.WFSV.IsSuppressEvents = True
				.ClientID = DirectCast(res.Fields, Screens.Client.Selector.Fields).ClientID
				.ClientIDSelector.Value = DirectCast(res.Fields, Screens.Client.Selector.Fields).ClientName
				WinForms.Settings.WFSV.IsSuppressEvents = False
				' On nullables '<>' yields Nothing when either side is Nothing, and If treats that
				' as False, so two extra clauses catch null transitions. Example: old Nothing and
				' new 5 makes the first clause Nothing and the second True, so the handler runs.
				' Old 5 and new 5 makes all three False, so the screen is not marked dirty.
				If (oldClientID <> .ClientID) OrElse (oldClientID Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (oldClientID IsNot Nothing AndAlso .ClientID Is Nothing) Then
					_cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Fills the six address boxes from the record for MainAddressID, fetching it once per box, or
	''' clears all six when there is no ID. It does not mark the screen dirty;
	''' MAIN_EDITADDRESSBUTTON_Click does that after calling it.
	''' </summary>
	Public Sub MainAddressID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .MainAddressID.HasValue Then
					.Address1TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.ADDRESS1, True)
				Else
					.Address1TextBox.Value = Nothing
				End If
				If .MainAddressID.HasValue Then
					.Address2TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.ADDRESS2, True)
				Else
					.Address2TextBox.Value = Nothing
				End If
				If .MainAddressID.HasValue Then
					.Address3TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.ADDRESS3, True)
				Else
					.Address3TextBox.Value = Nothing
				End If
				If .MainAddressID.HasValue Then
					.CountryTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.COUNTRY, True)
				Else
					.CountryTextBox.Value = Nothing
				End If
				If .MainAddressID.HasValue Then
					.PostcodeTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.POSTCODE, True)
				Else
					.PostcodeTextBox.Value = Nothing
				End If
				If .MainAddressID.HasValue Then
					.TownTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(DAL.Silos.Address.Fields.TOWN, True)
				Else
					.TownTextBox.Value = Nothing
				End If
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "MainAddressID_TextChanged")
			End If
		End Try
	End Sub

	''' <summary>
	''' Every field-change handler follows this shape: mark the binder dirty, then recompute Main
	''' permissions. The order matters because Main_RefreshControlPermissions reads IsDirty to
	''' decide on the modal lock and the Save button.
	''' </summary>
	Public Sub AWRSCodeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "AWRSCodeTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub BankAccountNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "BankAccountNoTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub BankAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "BankAddressTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub BankNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "BankNameTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub BankSortCodeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "BankSortCodeTextBox_TextChanged")
			End If
		End Try
	End Sub

	''' <summary>
	''' ClientIDSelectorButton_Click also calls this directly, once it has confirmed that the client
	''' actually changed.
	''' </summary>
	Public Sub ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "ClientIDSelector_TextChanged")
			End If
		End Try
	End Sub

	''' <summary>
	''' Currency is one of the three fields Main_IsValid requires, so clearing it keeps Save hidden
	''' even while the screen is dirty.
	''' </summary>
	Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")
			End If
		End Try
	End Sub

	Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
			End If
		End Try
	End Sub

	Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "NotesTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub OperationCountryIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "OperationCountryIDComboBox_SelectedValueChanged")
			End If
		End Try
	End Sub

	''' <summary>
	''' The supplier name is required by Main_IsValid; while its value is Nothing, Save stays
	''' hidden.
	''' </summary>
	Public Sub SupplierNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierNameTextBox_TextChanged")
			End If
		End Try
	End Sub

	Public Sub SupplierShortNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierShortNameTextBox_TextChanged")
			End If
		End Try
	End Sub

	''' <summary>
	''' The supplier type is the third required Main field checked by Main_IsValid.
	''' </summary>
	Public Sub SupplierTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "SupplierTypeIDComboBox_SelectedValueChanged")
			End If
		End Try
	End Sub

	Public Sub VATCountryIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "VATCountryIDComboBox_SelectedValueChanged")
			End If
		End Try
	End Sub

	Public Sub VATNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "VATNoTextBox_TextChanged")
			End If
		End Try
	End Sub

#End Region

#Region " Permissions "

#Region " Main "

	''' <summary>
	''' Dirty state last pushed to the main form by this section; the application-wide modal changes
	''' run only when the current dirty state differs from it.
	''' </summary>
	Dim _isModalMain As Boolean
	''' <summary>
	''' Recomputes Main-tab permissions from the binder's dirty flag and Main_IsValid. Save is shown
	''' only when the screen is dirty and valid. Cancel is shown when it is dirty or when the record
	''' is new, so a new record can always be closed. Example: on a saved supplier, typing a name
	''' makes isDirty True while _isModalMain is False. Other windows, both menus and the other tabs
	''' become Read, Delete is hidden, and Save and Cancel appear.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, _
												Optional ByVal gridName As String = Nothing)
		With _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isValidSection As Boolean = True
			If Not Main_IsValid() Then
				isValidSection = False
			End If
			If isDirty <> _isModalMain Then
				_isModalMain = isDirty
				App.MainForm.IsModal = isDirty
				Dim modalStateOtherPermission As WinForms.Security.PermissionType
				Dim modalStateSelfPermission As WinForms.Security.PermissionType
				If isDirty Then
					modalStateOtherPermission = WinForms.Security.PermissionType.Read
					modalStateSelfPermission = WinForms.Security.PermissionType.Hidden
				Else
					modalStateOtherPermission = WinForms.Security.PermissionType.Enabled
					modalStateSelfPermission = WinForms.Security.PermissionType.Enabled
				End If
				App.MainForm.SetNonActiveWindows(modalStateOtherPermission)
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalStateOtherPermission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalStateOtherPermission
				' Passing "Main" leaves the Main tab itself out, so the user stays able to work on
				' the tab being edited while the other tabs become Read.
				SetScreenTabModalPermissionType("Main", modalStateOtherPermission)
				.DeleteButton.ControlPermissions.ModalPermissionType = modalStateSelfPermission
			End If
			If Not isDirty OrElse Not isValidSection Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
			End If
			If isDirty OrElse .SupplierID Is Nothing Then
				.MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
			Else
				.MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
			End If
		End With
	End Sub

#End Region

#Region " Contact "

	''' <summary>
	''' Dirty state last applied by the Contact section; kept separately from _isModalMain, although
	''' both write App.MainForm.IsModal.
	''' </summary>
	Dim _isModalContact As Boolean
	''' <summary>
	''' Same flow as the Main section, with two differences: unsaved grid edits also count as dirty,
	''' and validity comes from the contact grid. While dirty, the add-contact button is hidden and
	''' the grid's edit button drops to Read. Grid permissions are re-applied on every call, not
	''' only when the dirty state flips.
	''' </summary>
	Public Sub Contact_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, _
												Optional ByVal gridName As String = Nothing)
		With _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			If _cfg.Fields.ContactGrid.IsDirty Then
				isDirty = True
			End If
			Dim isValidSection As Boolean = True
			If Not ContactGrid_IsValid() Then
				isValidSection = False
			End If
			If isDirty <> _isModalContact Then
				_isModalContact = isDirty
				App.MainForm.IsModal = isDirty
				Dim modalStateOtherPermission As WinForms.Security.PermissionType
				Dim modalStateSelfPermission As WinForms.Security.PermissionType
				If isDirty Then
					modalStateOtherPermission = WinForms.Security.PermissionType.Read
					modalStateSelfPermission = WinForms.Security.PermissionType.Hidden
				Else
					modalStateOtherPermission = WinForms.Security.PermissionType.Enabled
					modalStateSelfPermission = WinForms.Security.PermissionType.Enabled
				End If
				App.MainForm.SetNonActiveWindows(modalStateOtherPermission)
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalStateOtherPermission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalStateOtherPermission
				SetScreenTabModalPermissionType("Contact", modalStateOtherPermission)
				.DeleteButton.ControlPermissions.ModalPermissionType = modalStateSelfPermission
				.Contact_AddContact_SupplierButton.ControlPermissions.ModalPermissionType = modalStateSelfPermission
				Fields.ContactGrid_Columns.EditContact_SupplierButton.ControlPermissions.ModalPermissionType = modalStateOtherPermission
			End If
			If Not isDirty OrElse Not isValidSection Then
				.ContactSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
			Else
				.ContactSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
			End If
			If isDirty OrElse .SupplierID Is Nothing Then
				.ContactCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
			Else
				.ContactCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
			End If
			.ContactGrid.ApplyPermissionType()
		End With
	End Sub

#End Region

#End Region

#Region " Modal Permissions "

	''' <summary>
	''' Sets the modal permission on each of the three tabs except the one named. A name matching
	''' none of them changes all three.
	''' </summary>
	Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As WinForms.Security.PermissionType)

		With _cfg.Fields
			If excludeScreenTab <> "Main" Then
				.MainTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "Contact" Then
				.ContactTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "ContactLog" Then
				.ContactLogTab.ControlPermissions.ModalPermissionType = permissionType
			End If
		End With

	End Sub

#End Region

#Region " Section Validations "

	''' <summary>
	''' Requires a currency, a supplier type and a supplier name value that is not Nothing; no other
	''' Main field is checked.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			If Not .CurrencyIDComboBox.SelectedValue.HasValue Then Return False
			If .SupplierNameTextBox.Value Is Nothing Then Return False
			If Not .SupplierTypeIDComboBox.SelectedValue.HasValue Then Return False
		End With
		Return True
	End Function

	''' <summary>
	''' A hidden grid or one with no data counts as valid, so it never blocks the section. Otherwise
	''' any row whose stored ISVALID is False fails. A clean grid then passes, and a dirty grid
	''' passes only when its current row is valid. Because ContactGrid_RowIsValid rejects only
	''' Nothing, a dirty grid with no current row is invalid.
	''' </summary>
	Public Function ContactGrid_IsValid() As Boolean
		With _cfg.Fields
			If .ContactGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Hidden OrElse .ContactGrid.Data Is Nothing Then
				Return True
			End If
			If (From row As DataRow In .ContactGrid.Data Where Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName)).Any Then
				Return False
			End If
			If Not .ContactGrid.IsDirty OrElse ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True)) Then
				Return True
			End If
			Return False
		End With
	End Function

	''' <summary>
	''' The only rule is that the row exists; every non-Nothing row counts as valid.
	''' </summary>
	Public Function ContactGrid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
		With _cfg.Fields
			If row Is Nothing Then Return False
			Return True
		End With
	End Function

#End Region

#Region " State "

	''' <summary>
	''' The two flags are always opposite: one is true for a record with no SupplierID yet, the
	''' other for an existing record.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(.SupplierID Is Nothing, .SupplierID IsNot Nothing)
		End With
	End Function

	''' <summary>
	''' Rebuilds the state, clears the earlier state permissions, sets the new ones, then applies
	''' them. The reset has to come first so a Hidden set while the record was new does not stay
	''' after the record gains an ID. In edit state the currency becomes read-only. In add state
	''' both contact tabs, Delete and the edit-address button are hidden, since there is no saved
	''' supplier to attach them to.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()

				.MainTab.ControlPermissions.ResetState()
				.ContactTab.ControlPermissions.ResetState()
				.ContactLogTab.ControlPermissions.ResetState()

				If .Tabs.SelectedTab = .ContactTab.Name Then
					.ContactTab.ControlPermissions.ResetState()
				End If
				If .Tabs.SelectedTab = .ContactTab.Name Then
					.ContactSaveButton.ControlPermissions.ResetState()
				End If
				If .Tabs.SelectedTab = .ContactLogTab.Name Then
					.ContactLogTab.ControlPermissions.ResetState()
				End If
				.CurrencyIDComboBox.ControlPermissions.ResetState()
				.DeleteButton.ControlPermissions.ResetState()
				.Main_EditAddressButton.ControlPermissions.ResetState()

				If _currentState.Edit Then
					.CurrencyIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Read
				End If
				If _currentState.Add Then
					.ContactTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
					' If the tab about to be hidden is selected, the default tab is selected
					' instead. The check below then runs after that switch, so it only hides the
					' contact Save button if that tab is somehow still selected.
					If .Tabs.SelectedTab = .ContactTab.Name Then
						.Tabs.SelectDefaultTab(False)
					End If
					If .Tabs.SelectedTab = .ContactTab.Name Then
						.ContactSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
					End If
				End If
				If _currentState.Add Then
					.ContactLogTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
					If .Tabs.SelectedTab = .ContactLogTab.Name Then
						.Tabs.SelectDefaultTab(False)
					End If
				End If
				If _currentState.Add Then
					.DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If
				If _currentState.Add Then
					.Main_EditAddressButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If

				' Applied only after every StatePermissionType is set, so each control takes its
				' final permission once.
				.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
				.DeleteButton.ControlPermissions.ApplyPermissionType()
				.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

				.MainTab.ControlPermissions.ApplyPermissionType()
				.ContactTab.ControlPermissions.ApplyPermissionType()
				.ContactLogTab.ControlPermissions.ApplyPermissionType()
				If .Tabs.SelectedTab = .ContactTab.Name Then
					.ContactTab.ControlPermissions.ApplyPermissionType()
				End If
				If .Tabs.SelectedTab = .ContactTab.Name Then
					.ContactSaveButton.ControlPermissions.ApplyPermissionType()
				End If
				If .Tabs.SelectedTab = .ContactLogTab.Name Then
					.ContactLogTab.ControlPermissions.ApplyPermissionType()
				End If
			End With
		Catch exScreenData As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(exScreenData.ErrorType, exScreenData.Message, Nothing, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Supplier\Supplier.Details\BusinessLogic.vb", "RefreshState")
			End If
		End Try
	End Sub

#End Region

#Region "Cancel/Save Logic"

	''' <summary>
	''' Returns at once unless Save is Enabled, which also covers the Alt+S path. A failed
	''' Main_PreSave stops before anything is saved. The screen is reloaded only after a successful
	''' Main_Save; on failure the user's edits stay on screen.
	''' </summary>
	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim ok As Boolean = True
		Dim saveContact As Boolean = True
		Dim isPartialSuccess As Boolean = False
		With _cfg.Fields
			If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
				Return
			End If
			If Not _cfg.DataBinder.Main_PreSave() Then Return
			ok = _cfg.DataBinder.Main_Save()
			If ok Then
				isPartialSuccess = True
			End If
			If ok And saveContact Then
				_cfg.Refresh()
			End If
		End With
	End Sub

	''' <summary>
	''' Saves the contact grid and records any partial success. When rows fail, the message carries
	''' their count; for example 2 failures gives "2 record(s) could not be saved. ...". A full
	''' success reloads the whole screen. Otherwise only the grid is reloaded and the error message
	''' is shown.
	''' </summary>
	Public Sub ContactSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim ok As Boolean = True
		Dim saveContact As Boolean = True
		Dim isPartialSuccess As Boolean = False
		With _cfg.Fields
			If Not .ContactSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
				Return
			End If
			If ok Then
				If saveContact Then
					saveContact = _cfg.DataBinder.ContactGrid_Save()
				End If
				If .ContactGrid.IsPartialSuccess Then
					isPartialSuccess = True
				End If
				If .ContactGrid.HasError Then
					.ContactGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ContactGrid.ErrorCount)
				Else
					.ContactGrid.SaveErrorMessage = Nothing
				End If
			End If
			If ok And saveContact Then
				_cfg.Refresh()
			Else
				If ok Then
					_cfg.DataBinder.Refresh_ContactGrid()
					If .ContactGrid.HasError Then
						WinForms.Helpers.MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage, False)
					End If
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' For a new record, the dirty flag is cleared and permissions are recomputed before the screen
	''' closes, so the modal lock on other windows, menus and tabs is released. For an existing
	''' record, Refresh reloads the stored data and drops the edits.
	''' </summary>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			If .SupplierID Is Nothing Then
				_cfg.DataBinder.IsDirty = False
				Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Keyboard, Nothing)
				App.MainForm.CloseScreen(_cfg)
			Else
				_cfg.Refresh()
			End If
		End With
	End Sub

#End Region

#Region "Delete Logic"

	''' <summary>
	''' Closes the screen only after the user answers Yes and DataBinder.Delete returns True; on No
	''' or a failed delete the screen stays open.
	''' </summary>
	Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
				Dim success As Boolean = False
				success = _cfg.DataBinder.Delete()
				If success Then
					App.MainForm.CloseScreen(_cfg)
				End If
			End If
		End With
	End Sub

#End Region

#Region " Grid Refresh "

	''' <summary>
	''' When focus leaves an invalid grid whose current row is a new row, that row is deleted, so an
	''' unfinished new row cannot keep the section invalid.
	''' </summary>
	Friend Sub ContactGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			If Not ContactGrid_IsValid() AndAlso .ContactGrid.CurrentRow(False) IsNot Nothing AndAlso .ContactGrid.CurrentRow(False).IsNewRow Then
				.ContactGrid.DeleteCurrentRow()
			End If
		End With
	End Sub

#End Region

#Region " Tab Count "

	''' <summary>
	''' Existing records show counts from the cached CONTACTCOUNT and CONTACTLOGCOUNT values, for
	''' example 3 contacts gives "Contacts (3)". A Nothing count joins as nothing and gives
	''' "Contacts ()". New records show plain captions.
	''' </summary>
	Friend Sub ApplyTabCount()
		With _cfg.Fields
			If .SupplierID IsNot Nothing Then
				.Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(DAL.Silos.Supplier.Fields.CONTACTCOUNT, True) & ")")
				.Tabs.SetCaption("ContactLog", "Contact Log (" & SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(DAL.Silos.Supplier.Fields.CONTACTLOGCOUNT, True) & ")")
			Else
				.Tabs.SetCaption("Contact", "Contacts")
				.Tabs.SetCaption("ContactLog", "Contact Log")
			End If
		End With
	End Sub

#End Region

End Class
End Namespace
