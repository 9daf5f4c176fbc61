' Runs the client statement details screen. It handles button clicks, grid button clicks, keyboard
' shortcuts and field edits, and works out which controls the user may use. Every handler works
' through the Configuration given to the constructor, which supplies the fields, data binder,
' custom methods and Refresh. Edits mark the binder dirty and call Main_RefreshControlPermissions,
' which puts the main form into modal mode and drops other windows, menus, tabs and action buttons
' to Read until the data is clean again. RefreshState derives a State from the record's ID and
' sent flag, then resets, restricts and applies tab and button permissions. Successful saves,
' cancels and dialogs that change data lead back to _cfg.Refresh.
Namespace ClientStatement.Details
''' <summary>BusinessLogic class for ClientStatement.Details.</summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and shared by every handler. The screen's fields, data binder,
    ''' custom method results and abort flags are all read and written through it, so handlers talk
    ''' to each other only through this object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Holds Nothing until RefreshState first runs. After that it keeps the State from the most
    ''' recent RefreshState call, which CurrentState exposes.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Any tab switch triggers a full configuration refresh, whichever tab is now selected.
    ''' </summary>
    Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)

        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Copies the screen's ClientID into the spawn parameters and opens the balance screen. This
    ''' screen is not refreshed afterwards, so it only shows changes made there after a later
    ''' refresh.
    ''' </summary>
    Public Sub EDITCLIENTRECEIPT_BALANCEBUTTON_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Dim _spawn As New ClientReceipt_Balance.Details.SpawnParameters
            _spawn.ClientID = _cfg.Fields.ClientID

            CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(ClientReceipt_Balance.Details.Configuration), _spawn, False)
        End With

    End Sub

    ''' <summary>
    ''' Delegates the work to the custom method and stores its result on _cfg.CustomMethodResult,
    ''' where other code can read it. A message box appears only when the result reports a message.
    ''' </summary>
    Public Sub UpdateClientStatementButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateClientStatementButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                ' The exception is logged and swallowed, so the screen stays open. If the custom
                ' method threw, CustomMethodResult keeps its previous value, because the
                ' assignment never ran.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Same pattern as the update button: the custom method runs, its result is stored on the
    ''' configuration, any user message is shown, and exceptions are logged without closing the
    ''' screen.
    ''' </summary>
    Public Sub EmailClientStatementButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.EmailClientStatementButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts. F7 and F8 move focus between controls, passing False and True
    ''' respectively to SelectNextControl. F12 and F11 only focus Save and Cancel, and only on the
    ''' Main tab. Alt+S and Alt+C also run the handlers, but only when that button has Full
    ''' permission. Any other key is ignored.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full AndAlso
                     .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler is called with Nothing for sender and e, so
                        ' MainSaveButton_Click must not depend on them. It also repeats its own
                        ' Full permission check.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                    Exit Sub
                ElseIf ((e.Alt And e.KeyCode = System.Windows.Forms.Keys.C)) Then
                    If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Main") Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch exData As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message.
            ' Any other exception is reported as GeneralError, with the exception object passed
            ' instead of a message.
            _cfg.SetAbortAndClose(CType(exData.ErrorType, Integer), exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorTypeEnum.GeneralError, Integer), Nothing, ex, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            ' Finally runs even after Exit Sub in the Catch blocks, so an abort flagged by either
            ' catch always reaches ScreenCriticalError. The same happens if the flag was already
            ' set before this handler ran.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Each grid is initialised once, on first use. After that it is rebound only when the screen
    ''' is not yet initialised, the grid is dirty, or its cached data reports invalid. For example,
    ''' with the screen initialised, the grid clean and the data valid, nothing is rebound and the
    ''' current rows stay.
    ''' </summary>
    Public Sub RefreshGrids_OrdersTab(sender As System.Object, e As System.EventArgs)

        If Not _cfg.Fields.ClientStatementReceiptGrid.IsInitialised Then
            _cfg.Fields.ClientStatementReceiptGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientStatementReceiptGrid.IsDirty OrElse Not ClientStatementReceiptGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ClientStatementReceiptGrid()

            'always enable the grid so that it can fire the CellMouseClick event.
            _cfg.Fields.ClientStatementReceiptGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
        End If

        ' The sales order grid is checked on its own, so one grid can rebind while the other keeps
        ' its rows.
        If Not _cfg.Fields.ClientStatementSalesOrderGrid.IsInitialised Then
            _cfg.Fields.ClientStatementSalesOrderGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientStatementSalesOrderGrid.IsDirty OrElse Not ClientStatementSalesOrderGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ClientStatementSalesOrderGrid()

            'always enable the grid so that it can fire the CellMouseClick event.
            _cfg.Fields.ClientStatementSalesOrderGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
        End If

    End Sub

    ''' <summary>
    ''' Grid button dispatch by button name. Rows with no ClientReceiptID are skipped. The receipt
    ''' editor opens as a dialog, and this screen refreshes unless the user cancelled without a
    ''' row-version validation. For example, Cancel with HasRowVersionValidation False gives no
    ''' refresh, while Cancel with it True still refreshes.
    ''' </summary>
    Public Sub ClientStatementReceiptGrid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case "CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTRECEIPTBUTTON"

                    If row.Value(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID) Is Nothing Then Exit Sub

                    Dim _screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(ClientReceipt.Editor.Configuration), New ClientReceipt.Editor.SpawnParameters With {
                     .ClientReceiptID = row.Value(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID)
                 })

                    If _screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse _screenResult.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                ' The payment editor is also keyed by the row's ClientReceiptID column, passed as
                ' ClientReceiptID. The same Cancel and row-version rule decides whether to
                ' refresh.
                Case "CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTPAYMENTBUTTON"

                    If row.Value(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID) Is Nothing Then Exit Sub

                    Dim _screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(ClientPayment.Editor.Configuration), New ClientPayment.Editor.SpawnParameters With {
                     .ClientReceiptID = row.Value(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID)
                 })

                    If _screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse _screenResult.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Sales orders open as a separate screen rather than a dialog. No result comes back, so this
    ''' screen is never refreshed from here.
    ''' </summary>
    Public Sub ClientStatementSalesOrderGrid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case "CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON"

                    If row.Value(Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID) Is Nothing Then Exit Sub

                    CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {
                     .SalesOrderID = row.Value(Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID)
                 }, False)

            End Select

        End With

    End Sub

    ''' <summary>
    ''' A double click reuses the edit button's path only when the user could use that button. That
    ''' means Full permission, or Write on a button that is neither a data action nor modal. For
    ''' example, Write on a data-action button makes the double click do nothing.
    ''' </summary>
    Friend Sub ClientStatementSalesOrderGrid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            If Fields.ClientStatementSalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full OrElse
                   (Fields.ClientStatementSalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write AndAlso Not Fields.ClientStatementSalesOrderGrid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not Fields.ClientStatementSalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then
                ClientStatementSalesOrderGrid_ButtonClick(sender, "CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON", row)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Any change of selected location marks the binder dirty and recomputes permissions. The first
    ''' such change switches the app into modal mode.
    ''' </summary>
    Public Sub LocationIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.DataChange, Nothing)

            End With
        Catch exData As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(CType(exData.ErrorType, Integer), exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorTypeEnum.GeneralError, Integer), Nothing, ex, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Each text change marks the binder dirty and recomputes permissions. Modal mode is only
    ''' switched on the first change, because later calls see an unchanged dirty flag.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.DataChange, Nothing)

            End With
        Catch exData As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(CType(exData.ErrorType, Integer), exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorTypeEnum.GeneralError, Integer), Nothing, ex, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Static _previousIsData belongs to this instance and starts False, so the modal block runs
    ''' only when the dirty flag flips. For example, the first edit flips False to True and enters
    ''' modal mode, and later edits skip the block. A clean state after save or cancel flips it back
    ''' and restores Full.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

        Static _previousIsData As Boolean

        ' Both variables receive the same value and are only assigned inside the change block.
        ' Outside it they keep their defaults and are not used.
        Dim _modalPermissionType As CloudStreet.WinForms.Security.PermissionType
        Dim _nonModalPermissionType As CloudStreet.WinForms.Security.PermissionType

        With _cfg.Fields

            Dim _isData As Boolean = _cfg.DataBinder.IsDirty

            Dim _isValid As Boolean = True

            'Only change the modal state of the application when the data state changes.
            If _isData <> _previousIsData Then
                _previousIsData = _isData
                CloudStreet.WinForms.Base.App.MainForm.IsModal = _isData

                ' Dirty data puts the app in modal mode: other windows, menus and tabs drop to
                ' Read, as do the four action buttons, so they can't run over unsaved
                ' edits. Clean data restores Full everywhere.
                If _isData Then
                    _modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                    _nonModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                Else
                    _modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
                    _nonModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
                End If

                CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(_modalPermissionType)
                CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = _modalPermissionType
                CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = _modalPermissionType
                ' The Main tab is excluded so the user can stay on the tab holding the unsaved
                ' edits while the other tabs drop to Read.
                SetScreenTabModalPermissionType("Main", _modalPermissionType)

                ' These set only the modal part of each button's permissions. RefreshState sets
                ' the state part separately, so a button made Read by record state stays
                ' restricted here too.
                .EditClientReceipt_BalanceButton.ControlPermissions.ModalPermissionType = _nonModalPermissionType
                .UpdateClientStatementButton.ControlPermissions.ModalPermissionType = _nonModalPermissionType
                .DeleteButton.ControlPermissions.ModalPermissionType = _nonModalPermissionType
                .EmailClientStatementButton.ControlPermissions.ModalPermissionType = _nonModalPermissionType
            End If

            'Main tab
            'Save button
            'If the screen data is valid then apply the record permissions, else do not enable the button as 
            'it will affect the state of the save button and associated actions (upon save).
            'If the screen data is not valid then force the save button unavailable.
            If _isData AndAlso _isValid Then
                ' Save is enabled only while there is dirty data, because _isValid is True at this
                ' point. Clean data always leaves Save at Read.
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
            End If

            'Cancel alters with data change but is available for clean and dirty data. 
            If _isData OrElse .ClientStatementID Is Nothing Then
                ' Cancel stays usable for a new record (no ClientStatementID) even when it is
                ' clean, so an unsaved add can be abandoned. A clean existing record gets Read.
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
            End If

        End With

    End Sub

    ''' <summary>Sets the modal permission type for all tabs except for one specified.</summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As CloudStreet.WinForms.Security.PermissionType)

        ' Tab names are compared as literal strings. Passing a name that matches none of the three
        ' applies the permission to every tab.
        Dim _fields = _cfg.Fields

        If excludeScreenTab <> "Main" Then
            _fields.MainTab.ControlPermissions.ModalPermissionType = permissionType
        End If

        If excludeScreenTab <> "Orders" Then
            _fields.OrdersTab.ControlPermissions.ModalPermissionType = permissionType
        End If

        If excludeScreenTab <> "ClientStatementReport" Then
            _fields.ClientStatementReportTab.ControlPermissions.ModalPermissionType = permissionType
        End If

    End Sub

    ''' <summary>
    ''' Add is True when there is no ClientStatementID, and the second flag is its exact complement.
    ''' IsSent is True only when the check box state exactly matches True.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(
                (.ClientStatementID Is Nothing),
                (.ClientStatementID IsNot Nothing),
                QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsSentCheckBox.IsChecked, True))
        End With

    End Function

    ''' <summary>
    ''' Permissions are rebuilt in a fixed order: compute the state, reset every tab and button, set
    ''' Read where the state forbids use, then apply. Resetting first stops a Read from an earlier
    ''' state surviving. For example, an existing sent statement keeps all tabs usable but leaves
    ''' all four action buttons at Read.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields

                _currentState = GetState()

                .MainTab.ControlPermissions.ResetState()
                .OrdersTab.ControlPermissions.ResetState()
                .ClientStatementReportTab.ControlPermissions.ResetState()

                If .Tabs.SelectedTab = .OrdersTab.Name Then
                    .OrdersTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientStatementReportTab.Name Then
                    .ClientStatementReportTab.ControlPermissions.ResetState()
                End If

                .EditClientReceipt_BalanceButton.ControlPermissions.ResetState()
                .UpdateClientStatementButton.ControlPermissions.ResetState()
                .DeleteButton.ControlPermissions.ResetState()
                .EmailClientStatementButton.ControlPermissions.ResetState()

                ' In add mode the Orders tab is made Read and, if it is selected, the default tab
                ' is chosen instead, so the user is not left on an unusable tab.
                If _currentState.Add Then
                    .OrdersTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                    If .Tabs.SelectedTab = .OrdersTab.Name Then
                        'Set the tab default to the Main Tab
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If

                If _currentState.Add Then
                    .ClientStatementReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                    If .Tabs.SelectedTab = .ClientStatementReportTab.Name Then
                        'Set the tab default to the Main Tab
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If

                ' The balance button is restricted both for a new record and for a sent one.
                ' Either condition alone is enough to make it Read.
                If _currentState.Add Then
                    .EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.IsSent Then
                    .EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                ' The update, delete and email buttons follow the same rule: Read when the record
                ' is new or already sent.
                If _currentState.Add Then
                    .UpdateClientStatementButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.IsSent Then
                    .UpdateClientStatementButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.Add Then
                    .DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.IsSent Then
                    .DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.Add Then
                    .EmailClientStatementButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                If _currentState.IsSent Then
                    .EmailClientStatementButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
                End If

                'Apply state permissions
                .EditClientReceipt_BalanceButton.ControlPermissions.ApplyPermissionType()
                ' State permissions take effect only here. Until ApplyPermissionType runs, the
                ' values set above are only stored.
                .UpdateClientStatementButton.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .EmailClientStatementButton.ControlPermissions.ApplyPermissionType()

                'Apply state for the tabbed screen.
                .MainTab.ControlPermissions.ApplyPermissionType()
                .OrdersTab.ControlPermissions.ApplyPermissionType()
                .ClientStatementReportTab.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .OrdersTab.Name Then
                    .OrdersTab.ControlPermissions.ApplyPermissionType()
                End If

                If .Tabs.SelectedTab = .ClientStatementReportTab.Name Then
                    .ClientStatementReportTab.ControlPermissions.ApplyPermissionType()
                End If

            End With
        Catch exData As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(CType(exData.ErrorType, Integer), exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(CType(CloudStreet.WinForms.Constants.ErrorTypeEnum.GeneralError, Integer), Nothing, ex, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Exits quietly unless Save has Full permission, which also guards the Alt+S path. Validation
    ''' failure in Main_PreSave stops before saving. A refresh follows only when Main_Save returns
    ''' True, so a failed save leaves the dirty data and modal state in place.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        Dim _saveSuccessful As Boolean = True
        Dim _loadSuccessful As Boolean = True
        Dim _isAdd As Boolean = False

        With _cfg.Fields
            'Check save permission state
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Full Then Exit Sub

            'Perform validation check
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            'Save current tab
            _saveSuccessful = _cfg.DataBinder.Main_Save()

            If _saveSuccessful Then
                _isAdd = True
            End If

            If _saveSuccessful And _loadSuccessful Then
                _cfg.Refresh()
            End If
        End With

    End Sub

    ''' <summary>
    ''' An existing record is refreshed. A new record is closed without a dirty check. IsDirty is
    ''' cleared first so Main_RefreshControlPermissions sees clean data, turns MainForm.IsModal off
    ''' and restores Full before the screen closes; otherwise the app would stay modal.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields

            If .ClientStatementID IsNot Nothing Then
                _cfg.Refresh()
            Else
                'Add state close without checking for dirty

                _cfg.DataBinder.IsDirty = False

                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Cancel, Nothing)

                CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)

            End If

        End With
    End Sub

    ''' <summary>
    ''' Nothing happens unless the user answers Yes. The screen closes only when Delete returns
    ''' True, so a failed delete leaves the screen open without a refresh.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields

            If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                Dim _deleteSuccessful As Boolean = False
                _deleteSuccessful = _cfg.DataBinder.Delete()

                If _deleteSuccessful Then
                    CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
                End If
            End If

        End With
    End Sub

End Class
End Namespace
