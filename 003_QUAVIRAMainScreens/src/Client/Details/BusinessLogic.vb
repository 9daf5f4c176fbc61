' Handles the events of a client details screen with Main, AccountDetails, Address, Contact and
' ContactLog tabs, reaching every field, the data binder and screen actions through the one
' Configuration given to the constructor. Field edits set the data binder's IsDirty flag and call
' that tab's RefreshControlPermissions method, which locks other windows, menus, tabs and buttons
' while changes are pending and enables Save or Cancel from validity. RefreshState and the
' RefreshState_ grid methods derive a State from the client ID and anonymity flag and apply it to
' controls and grid columns. Save, Cancel, Delete and the editor dialogs go through the data
' binder or main form, then refresh or close the screen.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Constants
Imports System.Windows.Forms
Imports QUAVIRA.Common.DAL.Silos

Namespace Client.Details
  Public Class BusinessLogic

#Region " Private Member Variables "

      ''' <summary>
      ''' The screen configuration that every method goes through for fields, the data binder,
      ''' refresh, close and abort handling. It is set once by the constructor and never replaced,
      ''' so all handlers of one instance act on the same screen.
      ''' </summary>
      Private ReadOnly _cfg As Configuration
      ''' <summary>
      ''' State captured by the last RefreshState call; it stays Nothing until RefreshState has run
      ''' once, and it is only reassigned there.
      ''' </summary>
      Private _currentState As State

#End Region

#Region " Public Properties "

      ''' <summary>
      ''' Returns the cached State from the last RefreshState rather than computing a new one. The
      ''' grid RefreshState_ methods call GetState directly instead, so they can see a newer state
      ''' than this property does between refreshes.
      ''' </summary>
      Friend ReadOnly Property CurrentState() As State
          Get
              Return _currentState
          End Get
      End Property

#End Region

#Region " Constructor "

      ''' <summary>
      ''' Every member dereferences _cfg without a check, so config must not be Nothing.
      ''' </summary>
      Public Sub New(ByVal config As Configuration)
          _cfg = config
      End Sub

#End Region

#Region " Tab Changed events "

      ''' <summary>
      ''' Any tab switch triggers a full screen refresh through the configuration, not just a reload
      ''' of the newly selected tab.
      ''' </summary>
      Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
          _cfg.Refresh()
      End Sub

#End Region

#Region " Button Click events " ' code-generated

      Public Sub ADDCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              ' The spawn parameters carry no ClientID, so the new screen of this same type starts
              ' with ClientID Nothing, which GetState reports as the Add state.
              Dim spawnParams As New Screens.Client.Details.SpawnParameters
              App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), spawnParams, False)

          End With

      End Sub

      Public Sub VIEWSALESORDERLINE_SALESANALYSISBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              Dim spawnParams As New Screens.SalesOrderLine_SalesAnalysis.Details.SpawnParameters
              ' The analysis screen is filtered to this client and to the year ending on the
              ' system date.
              spawnParams.ClientID = _cfg.Fields.ClientID
              ' The null-conditional call leaves DateFrom as Nothing when SysDate is Nothing,
              ' instead of throwing; when SysDate has a value, DateFrom is exactly one year
              ' earlier and DateTo is SysDate itself.
              spawnParams.DateFrom = QUAVIRA.Common.Helpers.RENNONOR.SysDate?.AddYears(-1)
              spawnParams.DateTo = QUAVIRA.Common.Helpers.RENNONOR.SysDate
              App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_SalesAnalysis.Details.Configuration), spawnParams, False)

          End With

      End Sub

      Public Sub ADDRESS_ADDADDRESS_CLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              Dim result As WinForms.Layout.Screens.ScreenResult
              ' Opens the address editor as a modal dialog for a new address of the current
              ' client; the returned ScreenResult carries the dialog result and whether row
              ' version validation happened.
              result = App.MainForm.OpenDialog(GetType(Screens.Address_Client.Editor.Configuration), New Screens.Address_Client.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

              ' The screen is re-read only when it holds no unsaved edits, so reloading after the
              ' dialog cannot replace changes the user has pending on this screen.
              If _cfg.DataBinder.IsDirty = False Then
                  ' A refresh follows any result other than Cancel, and also a Cancel that reports
                  ' row version validation. So an OK dialog refreshes, while a plain Cancel leaves
                  ' the screen as it is.
                  If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                      _cfg.Refresh()
                  End If
              End If

          End With

      End Sub

      Public Sub CONTACT_ADDCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              Dim result As WinForms.Layout.Screens.ScreenResult
              ' Same flow as the address add button: modal contact editor for this client, then a
              ' refresh only when the screen is clean and the dialog was not a plain Cancel.
              result = App.MainForm.OpenDialog(GetType(Screens.Contact.Editor.Configuration), New Screens.Contact.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

              If _cfg.DataBinder.IsDirty = False Then
                  If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                      _cfg.Refresh()
                  End If
              End If

          End With

      End Sub

      Public Sub CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              Dim result As WinForms.Layout.Screens.ScreenResult
              ' Same flow again for a new contact log entry of this client, with the same IsDirty
              ' gate and Cancel rule before refreshing.
              result = App.MainForm.OpenDialog(GetType(Screens.ContactLog_Client.Editor.Configuration), New Screens.ContactLog_Client.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

              If _cfg.DataBinder.IsDirty = False Then
                  If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                      _cfg.Refresh()
                  End If
              End If

          End With

      End Sub

#End Region

#Region " Key Down Event "

      ''' <summary>
      ''' Maps keyboard shortcuts for the screen: F7 and F8 move focus, F12 and F11 focus the
      ''' current tab's save or cancel button, and Alt+S or Alt+C run that save or cancel. Each
      ''' branch exits at once, so a single key press triggers at most one shortcut.
      ''' </summary>
      Public Sub KeyDown(ByVal e As KeyEventArgs)

          Try

              With _cfg

                  If e.KeyCode = Keys.F7 Then
                      ' F7 and F8 differ only in the direction flag passed to SelectNextControl,
                      ' False for F7 and True for F8, starting from the screen's active control.
                      _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                      Exit Sub
                  ElseIf e.KeyCode = Keys.F8 Then
                      _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                      Exit Sub
                  ElseIf e.KeyCode = Keys.F12 Then
                      ' Only the Main, AccountDetails and Contact tabs have save buttons, so F12
                      ' on the Address or ContactLog tab focuses nothing.
                      If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                      If .Fields.Tabs.SelectedTab = "AccountDetails" Then _cfg.Fields.AccountDetailsSaveButton.Select()
                      If .Fields.Tabs.SelectedTab = "Contact" Then _cfg.Fields.ContactSaveButton.Select()
                      Exit Sub
                  ElseIf e.Alt And e.KeyCode = Keys.S Then
                      ' Alt+S selects the button and calls its click handler directly with Nothing
                      ' arguments, but only when that button's current permission is Enabled and
                      ' its own tab is the selected one. The tab name check means at most one of
                      ' the three saves runs.
                      If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                          .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                      End If
                      If .Fields.AccountDetailsSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "AccountDetails" Then
                          .Fields.AccountDetailsSaveButton.Select() : .BusinessLogic.AccountDetailsSaveButton_Click(Nothing, Nothing)
                      End If
                      If .Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
                          .Fields.ContactSaveButton.Select() : .BusinessLogic.ContactSaveButton_Click(Nothing, Nothing)
                      End If
                      Exit Sub
                  ElseIf e.KeyCode = Keys.F11 Then
                      ' F11 mirrors F12 for the cancel buttons; again nothing is focused on the
                      ' Address or ContactLog tab.
                      If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                      If .Fields.Tabs.SelectedTab = "AccountDetails" Then _cfg.Fields.AccountDetailsCancelButton.Select()
                      If .Fields.Tabs.SelectedTab = "Contact" Then _cfg.Fields.ContactCancelButton.Select()
                      Exit Sub
                  ElseIf e.Alt And e.KeyCode = Keys.C Then
                      If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                          ' All three tabs' cancel buttons route to the one shared
                          ' CancelButton_Click handler, so Alt+C behaves the same whichever tab is
                          ' active, as long as that tab's cancel button is Enabled.
                          .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                      End If
                      If .Fields.AccountDetailsCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "AccountDetails" Then
                          .Fields.AccountDetailsCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                      End If
                      If .Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
                          .Fields.ContactCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                      End If
                      Exit Sub
                  End If

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              ' A ScreenDataException passes its error type, message, parameter text and user
              ' message through to the abort request; the third argument is left at its default.
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              ' Any other exception is reported with error type 19 and the exception object
              ' itself.
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              ' The Finally block checks the abort flag even when no exception occurred here, so
              ' an abort already flagged on the configuration is also escalated to the main form.
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

#End Region

#Region " Refresh Grids Event " ' code-generated

      ''' <summary>
      ''' Initialises the address grid on first use, reapplies its column state, then reloads its
      ''' data when needed. The reload condition reduces to: screen not yet initialised, or grid
      ''' dirty, or cached data not valid. For example, an initialised screen with a clean grid and
      ''' valid cache skips the reload.
      ''' </summary>
      Public Sub RefreshGrids_AddressTab(ByVal sender As Object, e As EventArgs)

          If Not _cfg.Fields.AddressGrid.IsInitialised Then _cfg.Fields.AddressGrid.Initialise()

          ' Column state is refreshed before the data reload so the edit button's permission
          ' matches the current state whether or not data is reloaded.
          _cfg.BusinessLogic.RefreshState_AddressGrid()

          If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.AddressGrid.IsDirty) OrElse Not AddressGrid_DATA.IsValid Then
              _cfg.DataBinder.Refresh_AddressGrid()
              ' After a reload the grid's dependency permission is set to Enabled, which the
              ' contact tab version sets to Disabled when its filters fail.
              _cfg.Fields.AddressGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          End If

      End Sub

      ''' <summary>
      ''' Same flow as the address tab, with two early exits and a filter check. Contact data is
      ''' only loaded when the tab's filters are valid; otherwise the grid is emptied and its
      ''' dependency permission disabled.
      ''' </summary>
      Public Sub RefreshGrids_ContactTab(ByVal sender As Object, e As EventArgs)

          ' Skips work while a tab filter refresh is running or while the filter event tally is
          ' non-zero; the filter checkbox handler raises the tally around its cache reset so any
          ' refresh fired during it stops here.
          If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
          If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

          If _cfg.DataBinder.ContactTabFilters_IsValid() Then

              If Not _cfg.Fields.ContactGrid.IsInitialised Then _cfg.Fields.ContactGrid.Initialise()

              _cfg.BusinessLogic.RefreshState_ContactGrid()

              If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.ContactGrid.IsDirty) OrElse Not ContactGrid_DATA.IsValid Then
                  _cfg.DataBinder.Refresh_ContactGrid()
                  _cfg.Fields.ContactGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
              End If

          Else

              ' Invalid filters leave the grid empty and disabled rather than showing rows that do
              ' not match the filters.
              _cfg.Fields.ContactGrid.Clear()
              _cfg.Fields.ContactGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

          End If

      End Sub

      ''' <summary>
      ''' Same initialise, column-state and conditional reload steps as the address tab, applied to
      ''' the contact log grid.
      ''' </summary>
      Public Sub RefreshGrids_ContactLogTab(ByVal sender As Object, e As EventArgs)

          If Not _cfg.Fields.ContactLogGrid.IsInitialised Then _cfg.Fields.ContactLogGrid.Initialise()

          _cfg.BusinessLogic.RefreshState_ContactLogGrid()

          If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.ContactLogGrid.IsDirty) OrElse Not ContactLogGrid_DATA.IsValid Then
              _cfg.DataBinder.Refresh_ContactLogGrid()
              _cfg.Fields.ContactLogGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          End If

      End Sub

#End Region

#Region " State Event "

      ''' <summary>
      ''' Recomputes state-driven permissions for the address grid's edit button. The state comes
      ''' from a fresh GetState call, not the cached CurrentState. Permissions are reset first, then
      ''' a state value is set, then applied, so a value left from an earlier anonymous state cannot
      ''' survive.
      ''' </summary>
      Public Sub RefreshState_AddressGrid()

          Try

              With _cfg.Fields

                  Dim screenState = GetState()

                  ' reset the permissiontype state and modal state as we will need to reload it here
                  .AddressGrid.ControlPermissions.ResetState()

                  ' reset the column permissiontype state and modal state as we will need to reload it here
                  Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.ResetState()

                  ' Add permissions for this row state
                  If screenState.IsAnonymous Then Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                  ' Apply changes
                  Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.ApplyPermissionType()

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              ' Errors are handled with the same abort pattern as the other handlers in this
              ' class.
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' For an anonymous client the contact grid and its three flag columns become view-only and
      ''' the edit button is disabled. The column permissions are applied here; the grid-level
      ''' permission is applied by Contact_RefreshControlPermissions through
      ''' ContactGrid.ApplyPermissionType.
      ''' </summary>
      Public Sub RefreshState_ContactGrid()

          Try

              With _cfg.Fields

                  Dim screenState = GetState()

                  ' reset the permissiontype state and modal state as we will need to reload it here
                  .ContactGrid.ControlPermissions.ResetState()

                  ' reset the column permissiontype state and modal state as we will need to reload it here
                  Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ResetState()
                  Fields.ContactGrid_Columns.IsInvoiceContact.ControlPermissions.ResetState()
                  Fields.ContactGrid_Columns.IsStatementContact.ControlPermissions.ResetState()
                  Fields.ContactGrid_Columns.IsKeyContact.ControlPermissions.ResetState()

                  ' Add permissions for this row state
                  If screenState.IsAnonymous Then _cfg.Fields.ContactGrid.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If screenState.IsAnonymous Then Fields.ContactGrid_Columns.IsInvoiceContact.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If screenState.IsAnonymous Then Fields.ContactGrid_Columns.IsStatementContact.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If screenState.IsAnonymous Then Fields.ContactGrid_Columns.IsKeyContact.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If screenState.IsAnonymous Then Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                  ' Apply changes
                  Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ApplyPermissionType()
                  Fields.ContactGrid_Columns.IsInvoiceContact.ControlPermissions.ApplyPermissionType()
                  Fields.ContactGrid_Columns.IsStatementContact.ControlPermissions.ApplyPermissionType()
                  Fields.ContactGrid_Columns.IsKeyContact.ControlPermissions.ApplyPermissionType()

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try


      End Sub

      ''' <summary>
      ''' Same reset, set and apply sequence for the contact log grid, where only the edit button is
      ''' affected and only in the anonymous state.
      ''' </summary>
      Public Sub RefreshState_ContactLogGrid()

          Try

              With _cfg.Fields

                  Dim screenState = GetState()

                  ' reset the permissiontype state and modal state as we will need to reload it here
                  .ContactLogGrid.ControlPermissions.ResetState()

                  ' reset the column permissiontype state and modal state as we will need to reload it here
                  Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.ResetState()

                  ' Add permissions for this row state
                  If screenState.IsAnonymous Then Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                  ' Apply changes
                  Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.ApplyPermissionType()

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

#End Region

#Region " Grid Event "

      ''' <summary>
      ''' Writes the row's validation result into the COLUMN_ISVALID column, which
      ''' ContactGrid_IsValid later scans, then recomputes the Contact tab's permissions. A Nothing
      ''' row skips validation but still refreshes permissions.
      ''' </summary>
      Public Sub ContactGrid_GridChanged(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          ' set row validation result
          If Not row Is Nothing Then row.Value(Fields.ContactGrid_Columns.COLUMN_ISVALID) = ContactGrid_RowIsValid(row)

          ' set control permissions
          Contact_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ContactGrid.Name)

      End Sub

      ''' <summary>
      ''' Every cell edit revalidates the row first. When the key contact flag is switched on, that
      ''' flag is cleared on every other row of the grid's data table, keeping at most one key
      ''' contact.
      ''' </summary>
      Public Sub ContactGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              ' Mark everything else as invalid
              ContactGrid_GridChanged(sender, row)

              ' CBool of a Nothing cell gives False, so an empty flag cell never triggers the
              ' clearing loop.
              If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso CBool(row.Value(column)) Then
                  ' Set all other records to not be the key contact
                  For Each contactRow As DataRow In .ContactGrid.Data.Rows
                      ' Rows are matched by CONTACTID against the edited row's ContactID. For
                      ' example, with contacts 1, 2 and 3, ticking the key flag on contact 2 sets
                      ' ISKEYCONTACT to False on rows 1 and 3 only.
                      If contactRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
                          contactRow.SetField(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, False)
                      End If
                  Next
              End If

          End With

      End Sub

      ''' <summary>
      ''' Dispatches grid button clicks by button name. Only the edit button is handled; any other
      ''' name falls through to Case Else and does nothing.
      ''' </summary>
      Public Sub AddressGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              Select Case buttonName
                  Case "ADDRESSGRID_EDITADDRESS_CLIENTBUTTON"
                      ' A row without an AddressID has no record to open, so clicking its edit
                      ' button does nothing.
                      If row.Value(Fields.AddressGrid_Columns.AddressID) Is Nothing Then Exit Sub

                      Dim result As WinForms.Layout.Screens.ScreenResult
                      result = App.MainForm.OpenDialog(GetType(Screens.Address_Client.Editor.Configuration), New Screens.Address_Client.Editor.SpawnParameters() With {.AddressID = CType(row.Value(Fields.AddressGrid_Columns.AddressID), Integer?)})

                      ' Unlike the add-button handlers, this refresh is not gated on the data
                      ' binder's IsDirty flag; it depends only on the dialog result and row
                      ' version validation.
                      If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                          _cfg.Refresh()
                      End If

                  Case Else
                      ' No button clicked
              End Select

          End With

      End Sub

      Public Sub ContactGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              Select Case buttonName
                  Case "CONTACTGRID_EDITCONTACTBUTTON"
                      ' Same pattern as the address grid: rows without a ContactID are ignored,
                      ' and the contact editor opens for the row's ContactID.
                      If row.Value(Fields.ContactGrid_Columns.ContactID) Is Nothing Then Exit Sub

                      Dim result As WinForms.Layout.Screens.ScreenResult
                      result = App.MainForm.OpenDialog(GetType(Screens.Contact.Editor.Configuration), New Screens.Contact.Editor.SpawnParameters() With {.ContactID = CType(row.Value(Fields.ContactGrid_Columns.ContactID), Integer?)})

                      If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                          _cfg.Refresh()
                      End If

                  Case Else
                      ' No button clicked
              End Select

          End With

      End Sub

      Public Sub ContactLogGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              Select Case buttonName
                  Case "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON"
                      ' Same pattern for the contact log grid, keyed on ContactLogID.
                      If row.Value(Fields.ContactLogGrid_Columns.ContactLogID) Is Nothing Then Exit Sub

                      Dim result As WinForms.Layout.Screens.ScreenResult
                      result = App.MainForm.OpenDialog(GetType(Screens.ContactLog_Client.Editor.Configuration), New Screens.ContactLog_Client.Editor.SpawnParameters() With {.ContactLogID = CType(row.Value(Fields.ContactLogGrid_Columns.ContactLogID), Integer?)})

                      If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                          _cfg.Refresh()
                      End If

                  Case Else
                      ' No button clicked
              End Select

          End With

      End Sub


      ''' <summary>
      ''' Only clicks on the error button column of a row whose error flag is True show a message. A
      ''' Nothing error flag converts to False, so such rows show nothing.
      ''' </summary>
      Friend Sub ContactGrid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              If column.Equals(Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                  ' An empty error text gets a fixed fallback message, so the user is always told
                  ' something when the flagged error button is clicked.
                  If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                      CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CType(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT), String), False)
                  Else
                      CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                  End If
              End If

          End With

      End Sub

      ' Grid Double Click Events


      Friend Sub AddressGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          ' Double-clicking a row reuses the edit button's click handler, so both paths open the
          ' same editor.
          With _cfg.Fields

              ' The double-click fires when the edit button is Enabled, or when it is ViewOnly and
              ' is neither a data action nor modal-locked. A Disabled button, such as in the
              ' anonymous state, blocks the double-click too.
              If Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewOnly AndAlso Not Fields.AddressGrid_Columns.EditAddress_ClientButton.IsDataAction AndAlso Not Fields.AddressGrid_Columns.EditAddress_ClientButton.ControlPermissions.IsModal) Then AddressGrid_ButtonClick(sender, "ADDRESSGRID_EDITADDRESS_CLIENTBUTTON", row)

          End With

      End Sub

      Friend Sub ContactGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              ' Same permission test as the address grid, applied to the contact edit button
              ' before delegating to ContactGrid_ButtonClick.
              If Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewOnly AndAlso Not Fields.ContactGrid_Columns.EditContactButton.IsDataAction AndAlso Not Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.IsModal) Then ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACTBUTTON", row)

          End With

      End Sub

      Friend Sub ContactLogGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

          With _cfg.Fields

              ' Same permission test for the contact log edit button before delegating to
              ' ContactLogGrid_ButtonClick.
              If Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewOnly AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.IsDataAction AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.IsModal) Then ContactLogGrid_ButtonClick(sender, "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON", row)

          End With

      End Sub


#End Region

#Region " Tab Controls " ' code-generated

      Public Sub Contact_IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try

              With _cfg.Fields

                  ' The cached contact data is cleared while the tally is raised, so any grid
                  ' refresh triggered during the reset exits early in RefreshGrids_ContactTab. The
                  ' explicit refresh after the decrement then reloads the grid once with the new
                  ' filter.
                  _cfg.TabFilterEventTally.Increment()
                  ContactGrid_DATA.CacheItem = Nothing
                  _cfg.TabFilterEventTally.Decrement()
                  _cfg.BusinessLogic.RefreshGrids_ContactTab(sender, e)

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

#End Region

#Region " Base Field Changed Events "

      ''' <summary>
      ''' Each base field handler marks the shared data binder dirty and recomputes permissions for
      ''' the field's own tab. Fields on the Main tab call Main_RefreshControlPermissions with
      ''' KeyOrValueChanged.
      ''' </summary>
      Public Sub ClientNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' The combo box uses its SelectedValueChanged event, but the effect is identical to the text
      ''' box handlers: dirty flag set, Main permissions recomputed.
      ''' </summary>
      Public Sub ClientPriceGroupIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub ClientShortNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub ClientTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' Checkbox handlers use ToggleStateChanged with the same dirty and Main permission steps.
      ''' </summary>
      Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub IsWWAgencyCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub MainPhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  Main_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' From here on the fields belong to the AccountDetails tab, so their handlers call
      ''' AccountDetails_RefreshControlPermissions instead. IsDirty is one flag shared by all tabs.
      ''' </summary>
      Public Sub AccountManagerUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub CreditDaysTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub CreditDaysGraceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub CreditFromTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub CreditLimitTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub CreditLimitGraceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub DefaultDeliveryMethodIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub DefaultMarginTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub DeliveryDayOfWeekIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub DirectDebitScheduleTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub DiscPercentTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' Checkbox toggles on the AccountDetails tab follow the same dirty and AccountDetails
      ''' permission steps.
      ''' </summary>
      Public Sub IsAllowedSalesCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub IsSentStatementsCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      ''' <summary>
      ''' Multi-line notes fields are treated like any other field: every text change marks the
      ''' screen dirty.
      ''' </summary>
      Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub PickListAndDispatchNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

      Public Sub VATNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

          Try
              With _cfg.Fields
                  _cfg.DataBinder.IsDirty = True
                  AccountDetails_RefreshControlPermissions(UserInteractionType.KeyOrValueChanged)
              End With
          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

#End Region

#Region " RefreshControlPermissions Event "


      ''' <summary>
      ''' Last IsDirty value seen by Main_RefreshControlPermissions. It starts False, so a call on a
      ''' clean screen does no modal work until the screen first becomes dirty.
      ''' </summary>
      Private _Main_PreviousIsDirty As Boolean
      ''' <summary>
      ''' Recomputes the Main tab's buttons from dirtiness and validity. Window, menu and tab
      ''' locking runs only when IsDirty differs from the previous call; the Save and Cancel rules
      ''' run on every call. Example: a new client that is clean has Save Disabled and Cancel
      ''' Enabled; once a name and client type are entered, the screen is dirty and valid, so Save
      ''' becomes Enabled.
      ''' </summary>
      Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

          With _cfg.Fields

              Dim isDirty = _cfg.DataBinder.IsDirty()
              Dim mainIsValid = True

              ' Check grid validation result columns
              If Not Main_IsValid() Then mainIsValid = False

              ' Check if window modality has changed
              If isDirty <> _Main_PreviousIsDirty Then
                  ' The new value is stored before applying, so repeated calls with an unchanged
                  ' IsDirty skip the locking block.
                  _Main_PreviousIsDirty = isDirty

                  ' NB Where the modal state has changed, even though the screen itself is not modal, it is advisable
                  ' to set all other windows to modal. This is because the user could otherwise navigate to the other
                  ' window and break the current screen.
                  App.MainForm.IsModal = isDirty

                  Dim screenModalPermissionType As PermissionType
                  Dim windowModalPermissionType As PermissionType

                  ' Dirty makes other windows, menus and tabs ViewOnly and disables the add,
                  ' delete and analysis buttons; clean restores all of them to Enabled.
                  If isDirty = True Then
                      screenModalPermissionType = PermissionType.ViewOnly
                      windowModalPermissionType = PermissionType.Disabled
                  Else
                      screenModalPermissionType = PermissionType.Enabled
                      windowModalPermissionType = PermissionType.Enabled
                  End If

                  ' Do modal for the whole form
                  App.MainForm.SetNonActiveWindows(screenModalPermissionType)

                  App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
                  App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

                  ' Set this screens tab permissions # Not required for child screens
                  SetScreenTabModalPermissionType("Main", screenModalPermissionType)

                  ' Apply to other screen controls
                  .AddClientButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .DeleteButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
              End If

              ' Set the save permission type (button in this case)
              If isDirty AndAlso mainIsValid Then
                  .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

              ' Enable cancel when either dirty or a new record
              If isDirty OrElse .ClientID Is Nothing Then
                  ' Cancel stays Enabled for a new record even when clean, so the user can close
                  ' an unsaved Add screen.
                  .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

          End With

      End Sub

      ''' <summary>
      ''' Tracks the previous IsDirty for the AccountDetails tab separately from Main, so each tab
      ''' makes its own modal transition.
      ''' </summary>
      Private _AccountDetails_PreviousIsDirty As Boolean
      ''' <summary>
      ''' Same rules as Main_RefreshControlPermissions, but validity comes from
      ''' AccountDetails_IsValid, AccountDetails is the tab left unlocked, and the AccountDetails
      ''' save and cancel buttons are driven.
      ''' </summary>
      Public Sub AccountDetails_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

          With _cfg.Fields

              Dim isDirty = _cfg.DataBinder.IsDirty()
              Dim accountDetailsIsValid = True

              ' Check grid validation result columns
              If Not AccountDetails_IsValid() Then accountDetailsIsValid = False

              ' Check if window modality has changed
              If isDirty <> _AccountDetails_PreviousIsDirty Then
                  _AccountDetails_PreviousIsDirty = isDirty

                  ' NB Where the modal state has changed, even though the screen itself is not modal, it is advisable
                  ' to set all other windows to modal. This is because the user could otherwise navigate to the other
                  ' window and break the current screen.
                  App.MainForm.IsModal = isDirty

                  Dim screenModalPermissionType As PermissionType
                  Dim windowModalPermissionType As PermissionType

                  If isDirty = True Then
                      screenModalPermissionType = PermissionType.ViewOnly
                      windowModalPermissionType = PermissionType.Disabled
                  Else
                      screenModalPermissionType = PermissionType.Enabled
                      windowModalPermissionType = PermissionType.Enabled
                  End If

                  ' Do modal for the whole form
                  App.MainForm.SetNonActiveWindows(screenModalPermissionType)

                  App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
                  App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

                  ' Set this screens tab permissions # Not required for child screens
                  SetScreenTabModalPermissionType("AccountDetails", screenModalPermissionType)

                  ' Apply to other screen controls
                  .AddClientButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .DeleteButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
              End If

              ' Set the save permission type (button in this case)
              If isDirty AndAlso accountDetailsIsValid Then
                  .AccountDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .AccountDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

              ' Enable cancel when either dirty or a new record
              If isDirty OrElse .ClientID Is Nothing Then
                  .AccountDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .AccountDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

          End With

      End Sub

      ''' <summary>
      ''' Previous dirty value for the Contact tab, which also counts pending grid edits.
      ''' </summary>
      Private _Contact_PreviousIsDirty As Boolean
      ''' <summary>
      ''' Like the other tabs' permission methods, but the screen counts as dirty when either the
      ''' data binder or the contact grid is dirty. Validity comes from ContactGrid_IsValid, and the
      ''' grid's permissions are applied on every call.
      ''' </summary>
      Public Sub Contact_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

          With _cfg.Fields

              Dim isDirty = _cfg.DataBinder.IsDirty()
              ' Grid edits do not set the data binder's IsDirty, so the grid's own dirty flag is
              ' folded in here.
              If _cfg.Fields.ContactGrid.IsDirty Then isDirty = True
              Dim contactIsValid = True

              ' Check grid validation result columns
              If Not ContactGrid_IsValid() Then contactIsValid = False

              ' Check if window modality has changed
              If isDirty <> _Contact_PreviousIsDirty Then
                  _Contact_PreviousIsDirty = isDirty

                  ' NB Where the modal state has changed, even though the screen itself is not modal, it is advisable
                  ' to set all other windows to modal. This is because the user could otherwise navigate to the other
                  ' window and break the current screen.
                  App.MainForm.IsModal = isDirty

                  Dim screenModalPermissionType As PermissionType
                  Dim windowModalPermissionType As PermissionType

                  If isDirty = True Then
                      screenModalPermissionType = PermissionType.ViewOnly
                      windowModalPermissionType = PermissionType.Disabled
                  Else
                      screenModalPermissionType = PermissionType.Enabled
                      windowModalPermissionType = PermissionType.Enabled
                  End If

                  ' Do modal for the whole form
                  App.MainForm.SetNonActiveWindows(screenModalPermissionType)

                  App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
                  App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

                  ' Set this screens tab permissions # Not required for child screens
                  SetScreenTabModalPermissionType("Contact", screenModalPermissionType)

                  ' Apply to other screen controls
                  .Contact_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = screenModalPermissionType
                  .AddClientButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .DeleteButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  .Contact_AddContactButton.ControlPermissions.ModalPermissionType = windowModalPermissionType
                  Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ModalPermissionType = screenModalPermissionType
              End If

              ' Set the save permission type (button in this case)
              If isDirty AndAlso contactIsValid Then
                  .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

              ' Enable cancel when either dirty or a new record
              If isDirty OrElse .ClientID Is Nothing Then
                  .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
              Else
                  .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
              End If

              ' Apply to grids
              .ContactGrid.ApplyPermissionType()

          End With

      End Sub

      ''' <summary>
      ''' Sets the modal permission on every tab except the one named. For example, "Contact"
      ''' updates Main, AccountDetails, Address and ContactLog. A name matching none of the five
      ''' tabs updates all five.
      ''' </summary>
      Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

          With _cfg.Fields

              If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
              If excludeScreenTab <> "AccountDetails" Then .AccountDetailsTab.ControlPermissions.ModalPermissionType = permissionType
              If excludeScreenTab <> "Address" Then .AddressTab.ControlPermissions.ModalPermissionType = permissionType
              If excludeScreenTab <> "Contact" Then .ContactTab.ControlPermissions.ModalPermissionType = permissionType
              If excludeScreenTab <> "ContactLog" Then .ContactLogTab.ControlPermissions.ModalPermissionType = permissionType

          End With

      End Sub

#End Region

#Region " IsValid Event "

      ''' <summary>
      ''' Main tab validity requires a client name value that is not Nothing and a selected client
      ''' type; other Main fields are not checked.
      ''' </summary>
      Public Function Main_IsValid() As Boolean

          With _cfg.Fields

              ' Client name
              If .ClientNameTextBox.Value Is Nothing Then Return False

              ' Client type
              If Not .ClientTypeIDComboBox.SelectedValue.HasValue Then Return False

          End With

          Return True

      End Function

      ''' <summary>
      ''' AccountDetails validity only requires a direct debit schedule type to be selected.
      ''' </summary>
      Public Function AccountDetails_IsValid() As Boolean

          With _cfg.Fields

              ' Direct debit schedule type
              If Not .DirectDebitScheduleTypeIDComboBox.SelectedValue.HasValue Then Return False

          End With

          Return True

      End Function

      ''' <summary>
      ''' Returns True when the grid is disabled or has no data, so an empty or disabled grid never
      ''' blocks saving.
      ''' </summary>
      Public Function ContactGrid_IsValid() As Boolean

          With _cfg.Fields

              If .ContactGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ContactGrid.Data Is Nothing Then Return True

              ' Check data in the grid
              Dim result = (From row In .ContactGrid.Data Where Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName)).Any
              ' Check current row is valid only if it is dirty
              If Not result AndAlso .ContactGrid.IsDirty Then
                  Return ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True))
              Else
                  Return Not result
              End If

          End With

      End Function

      ''' <summary>
      ''' The only rule is that the row exists; any non-Nothing row passes.
      ''' </summary>
      Public Function ContactGrid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean

          With _cfg.Fields

              If row Is Nothing Then Return False

          End With

          Return True

      End Function

#End Region

#Region " GetState Event "

      Protected Function GetState() As State

          With _cfg.Fields

              ' The first two flags are opposites built from ClientID, so no client ID gives Add
              ' and any client ID gives Edit. The third flag is true only when the ExactMatch
              ' helper matches IsAnonymous against True.
              Return New State(.ClientID Is Nothing, Not .ClientID Is Nothing, QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsAnonymous, True))

          End With

      End Function

#End Region

#Region " RefreshState Event "

      ''' <summary>
      ''' Rebuilds state-based permissions for every tab, field and button. It caches the State,
      ''' resets all permissions, sets the state-based values, then applies them. It does nothing
      ''' while a tab filter refresh is in progress.
      ''' </summary>
      Public Sub RefreshState()

          Try

              If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

              With _cfg.Fields

                  _currentState = GetState()

                  ' reset the permissiontype state and modal state as we will need to reload it here

                  .MainTab.ControlPermissions.ResetState()
                  .AccountDetailsTab.ControlPermissions.ResetState()
                  .AddressTab.ControlPermissions.ResetState()
                  .ContactTab.ControlPermissions.ResetState()
                  .ContactLogTab.ControlPermissions.ResetState()

                  ' Save buttons exist only for the Main, AccountDetails and Contact tabs, and
                  ' only the selected tab's save button is reset here.
                  If .Tabs.SelectedTab = .MainTab.Name Then
                      .MainTab.ControlPermissions.ResetState()
                      .MainSaveButton.ControlPermissions.ResetState()

                  End If
                  If .Tabs.SelectedTab = .AccountDetailsTab.Name Then
                      .AccountDetailsTab.ControlPermissions.ResetState()
                      .AccountDetailsSaveButton.ControlPermissions.ResetState()

                  End If
                  If .Tabs.SelectedTab = .AddressTab.Name Then
                      .AddressTab.ControlPermissions.ResetState()

                  End If
                  If .Tabs.SelectedTab = .ContactTab.Name Then
                      .ContactTab.ControlPermissions.ResetState()
                      .ContactSaveButton.ControlPermissions.ResetState()

                  End If
                  If .Tabs.SelectedTab = .ContactLogTab.Name Then
                      .ContactLogTab.ControlPermissions.ResetState()

                  End If

                  .ClientNameTextBox.ControlPermissions.ResetState()
                  .ClientPriceGroupIDComboBox.ControlPermissions.ResetState()
                  .ClientShortNameTextBox.ControlPermissions.ResetState()
                  .ClientTypeIDComboBox.ControlPermissions.ResetState()
                  .IsActiveCheckBox.ControlPermissions.ResetState()
                  .IsWWAgencyCheckBox.ControlPermissions.ResetState()
                  .MainPhoneTextBox.ControlPermissions.ResetState()
                  .AccountManagerUIDComboBox.ControlPermissions.ResetState()
                  .CreditDaysTextBox.ControlPermissions.ResetState()
                  .CreditDaysGraceTextBox.ControlPermissions.ResetState()
                  .CreditFromTypeIDComboBox.ControlPermissions.ResetState()
                  .CreditLimitTextBox.ControlPermissions.ResetState()
                  .CreditLimitGraceTextBox.ControlPermissions.ResetState()
                  .DefaultDeliveryMethodIDComboBox.ControlPermissions.ResetState()
                  .DefaultMarginTextBox.ControlPermissions.ResetState()
                  .DeliveryDayOfWeekIDComboBox.ControlPermissions.ResetState()
                  .DirectDebitScheduleTypeIDComboBox.ControlPermissions.ResetState()
                  .DiscPercentTextBox.ControlPermissions.ResetState()
                  .IsAllowedSalesCheckBox.ControlPermissions.ResetState()
                  .IsSentStatementsCheckBox.ControlPermissions.ResetState()
                  .NotesTextBox.ControlPermissions.ResetState()
                  .PickListAndDispatchNotesTextBox.ControlPermissions.ResetState()
                  .VATNoTextBox.ControlPermissions.ResetState()

                  .Contact_IsActiveFilterCheckBox.ControlPermissions.ResetState()

                  .AddClientButton.ControlPermissions.ResetState()
                  .DeleteButton.ControlPermissions.ResetState()
                  .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ResetState()

                  .Address_AddAddress_ClientButton.ControlPermissions.ResetState()

                  .Contact_AddContactButton.ControlPermissions.ResetState()

                  .ContactLog_AddContactLog_ClientButton.ControlPermissions.ResetState()


                  ' Add permissions for this row state
                  If _currentState.IsAnonymous Then .ClientNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .ClientPriceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .ClientShortNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .ClientTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  ' Once the record exists (Edit state), the QUAVIRA agency flag is view-only. It
                  ' can be set only while adding.
                  If _currentState.Edit Then .IsWWAgencyCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .IsWWAgencyCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .MainPhoneTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .AccountManagerUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .CreditDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .CreditDaysGraceTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .CreditFromTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .CreditLimitTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .CreditLimitGraceTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .DefaultDeliveryMethodIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .DefaultMarginTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .DeliveryDayOfWeekIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .DirectDebitScheduleTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .DiscPercentTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .IsAllowedSalesCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .IsSentStatementsCheckBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .PickListAndDispatchNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then .VATNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ViewOnly

                  ' In the Add state there is no client yet, so the AccountDetails tab is
                  ' disabled. If it is selected, the default tab is chosen; SelectedTab is then
                  ' read again, so the save button is only disabled if the screen is still on this
                  ' tab.
                  If _currentState.Add Then
                      .AccountDetailsTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                      If .Tabs.SelectedTab = .AccountDetailsTab.Name Then .Tabs.SelectDefaultTab(False)
                      If .Tabs.SelectedTab = .AccountDetailsTab.Name Then .AccountDetailsSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  End If

                  ' The Address, Contact and ContactLog tabs follow the same Add-state rule:
                  ' disabled, and left for the default tab if currently selected.
                  If _currentState.Add Then
                      .AddressTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                      If .Tabs.SelectedTab = .AddressTab.Name Then .Tabs.SelectDefaultTab(False)
                  End If

                  If _currentState.Add Then
                      .ContactTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                      If .Tabs.SelectedTab = .ContactTab.Name Then .Tabs.SelectDefaultTab(False)
                      If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  End If

                  If _currentState.Add Then
                      .ContactLogTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                      If .Tabs.SelectedTab = .ContactLogTab.Name Then .Tabs.SelectDefaultTab(False)
                  End If

                  ' The anonymous state makes every tab view-only and, for the selected tab, its
                  ' save button view-only too.
                  If _currentState.IsAnonymous Then
                      .MainTab.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                      If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  End If
                  If _currentState.IsAnonymous Then
                      .AccountDetailsTab.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                      If .Tabs.SelectedTab = .AccountDetailsTab.Name Then .AccountDetailsSaveButton.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  End If
                  If _currentState.IsAnonymous Then .AddressTab.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  If _currentState.IsAnonymous Then
                      .ContactTab.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                      If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
                  End If
                  If _currentState.IsAnonymous Then .ContactLogTab.ControlPermissions.StatePermissionType = PermissionType.ViewOnly

                  ' In the Add state the add, delete and analysis buttons are disabled because
                  ' they need an existing client; in the anonymous state the add and delete
                  ' buttons and the three add-child buttons are disabled.
                  If _currentState.Add Then .AddClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.IsAnonymous Then .AddClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.IsAnonymous Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.Add Then .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.IsAnonymous Then .Address_AddAddress_ClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.IsAnonymous Then .Contact_AddContactButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                  If _currentState.IsAnonymous Then .ContactLog_AddContactLog_ClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                  ' Apply changes
                  .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                  .ClientPriceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                  .ClientShortNameTextBox.ControlPermissions.ApplyPermissionType()
                  .ClientTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                  .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                  .IsWWAgencyCheckBox.ControlPermissions.ApplyPermissionType()
                  .MainPhoneTextBox.ControlPermissions.ApplyPermissionType()
                  .AccountManagerUIDComboBox.ControlPermissions.ApplyPermissionType()
                  .CreditDaysTextBox.ControlPermissions.ApplyPermissionType()
                  .CreditDaysGraceTextBox.ControlPermissions.ApplyPermissionType()
                  .CreditFromTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                  .CreditLimitTextBox.ControlPermissions.ApplyPermissionType()
                  .CreditLimitGraceTextBox.ControlPermissions.ApplyPermissionType()
                  .DefaultDeliveryMethodIDComboBox.ControlPermissions.ApplyPermissionType()
                  .DefaultMarginTextBox.ControlPermissions.ApplyPermissionType()
                  .DeliveryDayOfWeekIDComboBox.ControlPermissions.ApplyPermissionType()
                  .DirectDebitScheduleTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                  .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
                  .IsAllowedSalesCheckBox.ControlPermissions.ApplyPermissionType()
                  .IsSentStatementsCheckBox.ControlPermissions.ApplyPermissionType()
                  .NotesTextBox.ControlPermissions.ApplyPermissionType()
                  .PickListAndDispatchNotesTextBox.ControlPermissions.ApplyPermissionType()
                  .VATNoTextBox.ControlPermissions.ApplyPermissionType()
                  .Contact_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                  .AddClientButton.ControlPermissions.ApplyPermissionType()
                  .DeleteButton.ControlPermissions.ApplyPermissionType()
                  .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ApplyPermissionType()
                  .Address_AddAddress_ClientButton.ControlPermissions.ApplyPermissionType()
                  .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()
                  .ContactLog_AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
                  .MainTab.ControlPermissions.ApplyPermissionType()
                  .AccountDetailsTab.ControlPermissions.ApplyPermissionType()
                  .AddressTab.ControlPermissions.ApplyPermissionType()
                  .ContactTab.ControlPermissions.ApplyPermissionType()
                  .ContactLogTab.ControlPermissions.ApplyPermissionType()


                  ' The selected tab and its save button are applied again, covering the save
                  ' buttons that were reset only for the selected tab.
                  If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .AccountDetailsTab.Name Then .AccountDetailsTab.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .AccountDetailsTab.Name Then .AccountDetailsSaveButton.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .AddressTab.Name Then .AddressTab.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ApplyPermissionType()
                  If .Tabs.SelectedTab = .ContactLogTab.Name Then .ContactLogTab.ControlPermissions.ApplyPermissionType()

              End With

          Catch dataEx As QUAVIRA.Common.Structures.ScreenDataException
              _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, , dataEx.ParameterText, dataEx.UserErrorMessage)
          Catch ex As Exception
              _cfg.SetAbortAndClose(19, , ex)
          Finally
              If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
          End Try

      End Sub

#End Region

#Region " Save Button Click Event "

      ''' <summary>
      ''' Saves the Main tab. It returns at once unless the save button is Enabled, so the Alt+S
      ''' path and a real click both obey the same permission. It then runs pre-save validation,
      ''' saves, and refreshes the screen after a successful save.
      ''' </summary>
      Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

          ' Warning all grids are handled on the one save button. When setting the data back to this screen, there is no need to update the
          ' screen caches, a refresh with this screen will simply re-read from the database so the only place the data should not be updated
          ' is in the relevant silo caches, otherwise you will be modifying parent screens that are behind it. If the save method un-commits
          ' the current screen, however it is still not possible to check for an uncommitted screen change in its grid save silo method 
          ' therefore an OkToSave boolean is used.
          Dim savedOK As Boolean = True
          Dim refreshScreen As Boolean = True
          Dim screenHasBeenPartiallySaved As Boolean = False

          With _cfg.Fields

              If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

              ' A failed pre-save stops before anything is written and leaves the screen
              ' unrefreshed, keeping the user's edits in place.
              If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub ' fails presave validation

              ' Main
              savedOK = _cfg.DataBinder.Main_Save()
              If savedOK Then screenHasBeenPartiallySaved = True

              ' A failed save skips the refresh, so the unsaved values stay on screen for
              ' correction.
              If savedOK And refreshScreen Then
                  _cfg.Refresh()
              End If

          End With

      End Sub

      ''' <summary>
      ''' Same guard, pre-save, save and refresh sequence for the AccountDetails tab, using its own
      ''' data binder methods.
      ''' </summary>
      Public Sub AccountDetailsSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

          ' Warning all grids are handled on the one save button. When setting the data back to this screen, there is no need to update the
          ' screen caches, a refresh with this screen will simply re-read from the database so the only place the data should not be updated
          ' is in the relevant silo caches, otherwise you will be modifying parent screens that are behind it. If the save method un-commits
          ' the current screen, however it is still not possible to check for an uncommitted screen change in its grid save silo method 
          ' therefore an OkToSave boolean is used.
          Dim savedOK As Boolean = True
          Dim refreshScreen As Boolean = True
          Dim screenHasBeenPartiallySaved As Boolean = False

          With _cfg.Fields

              If .AccountDetailsSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

              If Not _cfg.DataBinder.AccountDetails_PreSave() Then Exit Sub ' fails presave validation

              ' AccountDetails
              savedOK = _cfg.DataBinder.AccountDetails_Save()
              If savedOK Then screenHasBeenPartiallySaved = True

              If savedOK And refreshScreen Then
                  _cfg.Refresh()
              End If

          End With

      End Sub

      ''' <summary>
      ''' Saves the contact grid without a pre-save step. A True result from ContactGrid_Save leads
      ''' to a full screen refresh; a False result reloads only the contact grid and shows the
      ''' grid's save error message if it has errors.
      ''' </summary>
      Public Sub ContactSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

          ' Warning all grids are handled on the one save button. When setting the data back to this screen, there is no need to update the
          ' screen caches, a refresh with this screen will simply re-read from the database so the only place the data should not be updated
          ' is in the relevant silo caches, otherwise you will be modifying parent screens that are behind it. If the save method un-commits
          ' the current screen, however it is still not possible to check for an uncommitted screen change in its grid save silo method 
          ' therefore an OkToSave boolean is used.
          Dim savedOK As Boolean = True
          Dim refreshScreen As Boolean = True
          Dim screenHasBeenPartiallySaved As Boolean = False

          With _cfg.Fields

              If .ContactSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

              ' ContactGrid

              If savedOK Then

                  ' The grid save's return value decides between a full refresh and a grid-only
                  ' reload.
                  If refreshScreen Then refreshScreen = _cfg.DataBinder.ContactGrid_Save()
                  If .ContactGrid.IsPartialSuccess Then screenHasBeenPartiallySaved = True

                  ' The error message includes the failed record count; for example, two failed
                  ' rows give "2 record(s) could not be saved..."; with no errors it is cleared to
                  ' Nothing.
                  If .ContactGrid.HasError Then .ContactGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ContactGrid.ErrorCount) Else .ContactGrid.SaveErrorMessage = Nothing

              End If

              If savedOK And refreshScreen Then
                  _cfg.Refresh()
              Else
                  If savedOK Then
                      _cfg.DataBinder.Refresh_ContactGrid()
                      If .ContactGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage, False)
                  End If
              End If

          End With

      End Sub

#End Region

#Region " Cancel Button Click Event "

      ''' <summary>
      ''' Shared by all three tabs. For a new record it clears the dirty flag, lets
      ''' Main_RefreshControlPermissions run its clean transition, restoring other windows, menus
      ''' and tabs, and then closes the screen. For an existing record it refreshes, re-reading the
      ''' saved data over the edits.
      ''' </summary>
      Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              If .ClientID Is Nothing Then
                  _cfg.DataBinder.IsDirty = False
                  Main_RefreshControlPermissions(UserInteractionType.Cancel)
                  App.MainForm.CloseScreen(_cfg)
              Else
                  _cfg.Refresh()
              End If

          End With

      End Sub

#End Region

#Region " Delete Button Click Event "

      Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              ' Nothing is deleted unless the user answers Yes to the confirmation.
              If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then

                  Dim success As Boolean = False

                  ' Delete
                  success = _cfg.DataBinder.Delete()

                  ' Close this screen
                  If success Then App.MainForm.CloseScreen(_cfg)

              End If

          End With

      End Sub

#End Region

#Region " Other Events "

      ''' <summary>
      ''' When focus leaves the contact grid while it is invalid and the current row is a new row,
      ''' that row is deleted so an incomplete new contact is not left behind. Because
      ''' ContactGrid_RowIsValid only rejects Nothing, invalid here means a row flagged False or a
      ''' dirty grid with no current row.
      ''' </summary>
      Friend Sub ContactGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

          With _cfg.Fields

              If Not ContactGrid_IsValid() AndAlso .ContactGrid.CurrentRow(False) IsNot Nothing AndAlso .ContactGrid.CurrentRow(False).IsNewRow Then
                  .ContactGrid.DeleteCurrentRow()
              End If

          End With

      End Sub

      Friend Sub ApplyTabCount()

          With _cfg.Fields

              ' Captions show record counts only for an existing client; a new client shows plain
              ' captions because there is no cached record to count.
              If .ClientID IsNot Nothing Then ' this is an edit screen
                  ' Counts come from the screen cache as nullable integers; a count of 3 gives
                  ' "Addresses (3)", and a Nothing count concatenates as empty, giving "Addresses
                  ' ()".
                  .Tabs.SetCaption("Address", "Addresses (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.ADDRESSCOUNT, True) & ")")
                  .Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CONTACTCOUNT, True) & ")")
                  .Tabs.SetCaption("ContactLog", "Contact Log (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CONTACTLOGCOUNT, True) & ")")
              Else
                  .Tabs.SetCaption("Address", "Addresses")
                  .Tabs.SetCaption("Contact", "Contacts")
                  .Tabs.SetCaption("ContactLog", "Contact Log")
              End If

          End With

      End Sub

#End Region

  End Class
End Namespace
