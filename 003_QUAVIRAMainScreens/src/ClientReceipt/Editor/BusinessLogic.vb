' Drives the client receipt editor screen: it reacts to control events, keeps the Save and Cancel
' buttons in step with the dirty and validity flags, and recomputes which controls are editable
' from the current field values. Each TextChanged, SelectedValueChanged and ValueChanged handler
' ends up marking the data binder dirty and calling Main_RefreshControlPermissions, which asks
' Main_IsValid whether Save may be enabled. Handlers that change what is editable also call
' RefreshState, which builds a State through GetState and applies its flags to every control. All
' shared state lives in the Configuration held in _cfg: its Fields, DataBinder, CustomMethods
' hooks and close and abort flags. A hook result flagged as a screen data exception is rethrown,
' so the handler's catch sets abort-and-close and its Finally block reports the critical error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt.Editor

  Public Class BusinessLogic

#Region " Fields "

    ''' <summary>
    ''' Shared screen configuration, set once by the constructor. Every handler reads and writes
    ''' field values, the data binder's dirty flag, the custom method hooks and the close and abort
    ''' flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot of the field-derived flags that RefreshState took last. It stays Nothing until
    ''' RefreshState has run once, so callers of CurrentState must not read it before then.
    ''' </summary>
    Private _currentState As State

#End Region

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#Region " Event Handlers "

    ''' <summary>
    ''' Opens the voucher number dialog, seeded with the current VoucherNo, and passes the returned
    ''' dialog fields to the PostNav hook. A cancelled dialog skips the hook. An exception from the
    ''' hook is logged and the handler returns without setting abort-and-close, so the screen stays
    ''' open.
    ''' </summary>
    Public Sub MAIN_EDITVOUCHERNOBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields

        Dim res As Layout.Screens.ScreenResult
        res = App.MainForm.OpenDialog(GetType(VoucherNo.Editor.Configuration), New VoucherNo.Editor.SpawnParameters With {.VoucherNo = _cfg.Fields.VoucherNo})

        If res.Result = DialogResult.Cancel Then Exit Sub

        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_EDITVOUCHERNOBUTTON_PostNav(sender, e, DirectCast(res.Fields, VoucherNo.Editor.Fields))
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        Catch ex As System.Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "MAIN_EDITVOUCHERNOBUTTON_Click")
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen. F7 moves focus backwards and F8 forwards from the active
    ''' control. F12 and F11 only highlight Save and Cancel. Alt+S and Alt+C run the button logic
    ''' directly, but only when that button's current permission is Allow, which matches what a
    ''' mouse click would allow.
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
          ElseIf e.Alt And e.KeyCode = Keys.S Then 'save
            With .Fields.MainSaveButton
              If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                .Select()
                ' MainSaveButton_Click checks the permission again itself, so the check above only
                ' keeps focus from moving to a disabled button.
                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
            End With
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then 'cancel
            With .Fields.MainCancelButton
              If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                .Select()
                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
            End With
          End If
        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Finally runs even after a normal return, so a close flag already set elsewhere on _cfg
        ' also produces the critical error report here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "KeyDown")
      End Try
    End Sub

    ''' <summary>
    ''' Opens the client selector with Main_IsActive set only while no ClientReceiptID exists, that
    ''' is, for a receipt not yet saved. It then copies the chosen client's ID and name into the
    ''' screen.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Dim s As Layout.Screens.ScreenResult
        s = MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client_WithAdd.Selector.Configuration), New QUAVIRA.Main.Screens.Client_WithAdd.Selector.SpawnParameters With {.Main_IsActive = Not _cfg.Fields.ClientReceiptID.HasValue, .ClientID = Nothing})
        If s.Result = DialogResult.Cancel Then Exit Sub
        Dim old = .ClientID
        ' Events are suppressed while both values are written, so the selector's own change event
        ' does not fire on a half-updated pair. The change logic is then run once by the explicit
        ' call below.
        Settings.WFSV.IsSuppressEvents = True
        .ClientID = DirectCast(s.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientID
        .ClientIDSelector.Value = DirectCast(s.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientName
        Settings.WFSV.IsSuppressEvents = False
        ' Calls the client change handler only when the ID really changed, treating Nothing as a
        ' value. Traced through the expression: Nothing to Nothing gives no call, 3 to 3 gives no
        ' call, while 3 to 4, Nothing to 3 and 3 to Nothing each make the call.
        If old <> .ClientID OrElse (((old Is Nothing) OrElse (.ClientID Is Nothing)) AndAlso (((old Is Nothing) AndAlso Not (.ClientID Is Nothing)) OrElse Not ((old Is Nothing) AndAlso (.ClientID Is Nothing)))) Then _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
      End With
    End Sub

    ''' <summary>
    ''' Fills location ID, outstanding amount, location name and receipt amount from the selected
    ''' sales order, or clears all four when no order is set. The receipt amount is prefilled with
    ''' the order's outstanding amount.
    ''' </summary>
    Public Sub SalesOrderID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          If .SalesOrderID.HasValue Then
            ' Each of the four lookups fetches the sales order again by its ID and reads one
            ' column, so a change here needs the same change in all four branches to keep them
            ' consistent.
            .LocationID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.SALELOCATIONID, True)
          Else
            .LocationID = Nothing
          End If

          If .SalesOrderID.HasValue Then
            .OutstandingReceiptAmt = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.OUTSTANDINGRECEIPTAMT, True)
          Else
            .OutstandingReceiptAmt = Nothing
          End If

          If .SalesOrderID.HasValue Then
            .LocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALELOCATIONNAME, True)
          Else
            .LocationNameTextBox.Value = Nothing
          End If

          If .SalesOrderID.HasValue Then
            .ReceiptAmtTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.OUTSTANDINGRECEIPTAMT, True)
          Else
            .ReceiptAmtTextBox.Value = Nothing
          End If

          ' Called directly because the values above are set in code; this marks the binder dirty
          ' and refreshes Save and Cancel. RefreshState is not called, so editability is not
          ' recomputed here.
          ReceiptAmtTextBox_TextChanged(sender, e)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "SalesOrderID_TextChanged")
      End Try
    End Sub

    ''' <summary>
    ''' When the client changes, the voucher number text is cleared whether or not a client is now
    ''' set. The screen is then marked dirty, Save and Cancel are refreshed, editability is
    ''' recomputed, and the SetClientBalance hook runs.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          If .ClientID Is Nothing Then .VoucherNoTextTextBox.Value = Nothing

          If .ClientID.HasValue Then .VoucherNoTextTextBox.Value = Nothing

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

          ' RefreshState runs before the hook, so the hook sees controls already enabled or
          ' disabled for the new client.
          RefreshState()

          _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientBalance(sender, e)
          ' Turning the hook's failure into a thrown exception sends it through the catch below,
          ' so a failed balance update closes the screen instead of only showing a message.
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "ClientIDSelector_TextChanged")
      End Try
    End Sub

    ''' <summary>
    ''' A change of payment method clears the receipt amount and voucher text whether or not a
    ''' method is selected. The amount tendered is cleared only when the selection is empty. Then
    ''' the screen is marked dirty, editability is recomputed for the new method, and the
    ''' payment-method hook runs.
    ''' </summary>
    Public Sub PaymentMethodIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then .ReceiptAmtTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue.HasValue Then .ReceiptAmtTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then .VoucherNoTextTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then .VoucherNoTextTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then .VoucherNoTextTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue.HasValue Then .VoucherNoTextTextBox.Value = Nothing

          If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then .Amount_TenderedTextBox.Value = Nothing

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

          RefreshState()

          _cfg.CustomMethodResult = _cfg.CustomMethods.PaymentMethodIDComboBox_SelectedValueChanged(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "PaymentMethodIDComboBox_SelectedValueChanged")
      End Try
    End Sub

    ''' <summary>
    ''' The date, voucher text, amount tendered and receipt amount change handlers only mark the
    ''' screen dirty and refresh Save and Cancel. None of them recompute editability or call a hook.
    ''' </summary>
    Public Sub ReceiptDateTimeDateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "ReceiptDateTimeDateTimePicker_ValueChanged")
      End Try
    End Sub

    Public Sub VoucherNoTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "VoucherNoTextTextBox_TextChanged")
      End Try
    End Sub

    Public Sub Amount_TenderedTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "Amount_TenderedTextBox_TextChanged")
      End Try
    End Sub

    Public Sub ReceiptAmtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(Nothing)

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "ReceiptAmtTextBox_TextChanged")
      End Try
    End Sub

    ''' <summary>
    ''' Recalculates amounts through the UpdateAmounts hook only when the voucher text changed since
    ''' its last reset. ResetPrevText comes after the hook, so leaving the box again without editing
    ''' does not run the hook twice. If the hook throws, the reset is skipped.
    ''' </summary>
    Public Sub VoucherNoTextTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If .VoucherNoTextTextBox.HasTextChanged Then

            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            .VoucherNoTextTextBox.ResetPrevText()
          End If
        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "VoucherNoTextTextBox_Validated")
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the voucher text handler, for the amount tendered box.
    ''' </summary>
    Public Sub Amount_TenderedTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If .Amount_TenderedTextBox.HasTextChanged Then

            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            .Amount_TenderedTextBox.ResetPrevText()
          End If
        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "Amount_TenderedTextBox_Validated")
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern again for the receipt amount box. Values that SalesOrderID_TextChanged writes
    ''' in code also count as changed text here, as far as HasTextChanged reports them.
    ''' </summary>
    Public Sub ReceiptAmtTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If .ReceiptAmtTextBox.HasTextChanged Then

            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            .ReceiptAmtTextBox.ResetPrevText()
          End If
        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "ReceiptAmtTextBox_Validated")
      End Try
    End Sub

#End Region

    ''' <summary>
    ''' Enables Save only when the binder is dirty and Main_IsValid passes. While the binder is
    ''' dirty, the Cancel caption becomes "&amp;Cancel" with C as its access key; otherwise the
    ''' default caption comes back. Cancel itself stays allowed in both cases. The parameters are
    ''' not read; every caller here passes Nothing.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      ' A Static local in an instance method keeps its value per instance between calls.
      Static previousDirtyState As Boolean
      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then isValid = False

        Dim permissionType As Security.PermissionType
        Dim otherPermissionType As Security.PermissionType

        If isDirty <> previousDirtyState Then
          previousDirtyState = isDirty

          If isDirty Then
            permissionType = Security.PermissionType.Modify
            otherPermissionType = Security.PermissionType.DontAllow
          Else
            permissionType = Security.PermissionType.Allow
            otherPermissionType = Security.PermissionType.Allow
          End If

        End If

        ' Example: dirty after a client pick but with no receipt amount yet, Main_IsValid returns
        ' False and Save stays DontAllow until an amount is entered.
        If (isDirty AndAlso isValid) Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DontAllow
        End If

        If isDirty Then
          .MainCancelButton.Caption = "&Cancel"
        Else
          .MainCancelButton.ResetCaption()
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow

      End With
    End Sub

    ''' <summary>
    ''' Required-field check used to enable Save. Client, payment method, receipt date and receipt
    ''' amount must all be non-Nothing; the first missing one returns False. Amount tendered and
    ''' voucher text are not required.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields

        If .ClientID Is Nothing Then Return False

        If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then Return False

        If .ReceiptDateTimeDateTimePicker.Value Is Nothing Then Return False

        If .ReceiptAmtTextBox.Value Is Nothing Then Return False

        Return True
      End With
    End Function

#Region " State Methods "

    ''' <summary>
    ''' Builds the State from the field values. The arguments in order are: no receipt ID yet; a
    ''' receipt ID exists; a client is set; a receipt ID exists again; the method is unselected or
    ''' not 1; the method is unselected or not 5; the selection exactly matches 1.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(.ClientReceiptID Is Nothing, _
                            .ClientReceiptID IsNot Nothing, _
                            .ClientID IsNot Nothing, _
                            .ClientReceiptID IsNot Nothing, _
                            .PaymentMethodIDComboBox.SelectedValue Is Nothing OrElse .PaymentMethodIDComboBox.SelectedValue <> 1, _
                            .PaymentMethodIDComboBox.SelectedValue Is Nothing OrElse .PaymentMethodIDComboBox.SelectedValue <> 5, _
                            GeneralHelpers.ExactMatch(.PaymentMethodIDComboBox.SelectedValue, 1))
      End With
    End Function

    ''' <summary>
    ''' Recomputes state permissions in three passes. Every control is reset first, so no flag from
    ''' the previous state survives. Then each rule that holds assigns its permission. Finally each
    ''' control applies the result, combining it with its other permission layers inside
    ''' ControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .ClientIDSelector.ControlPermissions.ResetState()
          .ClientIDSelector_Button.ControlPermissions.ResetState()
          .PaymentMethodIDComboBox.ControlPermissions.ResetState()
          .ReceiptDateTimeDateTimePicker.ControlPermissions.ResetState()
          .VoucherNoTextTextBox.ControlPermissions.ResetState()
          .Amount_TenderedTextBox.ControlPermissions.ResetState()
          .ReceiptAmtTextBox.ControlPermissions.ResetState()

          .Main_EditVoucherNoButton.ControlPermissions.ResetState()

          ' Every rule for a given control assigns the same value, so the order of the rules does
          ' not matter. For example, the voucher text box becomes Modify if any of its five
          ' conditions holds.
          If _currentState.HasClientID Then .ClientIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.HasClientID Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.HasClientReceiptID Then .ClientIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.HasClientReceiptID Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.HasClientReceiptID Then .PaymentMethodIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.HasClientReceiptID Then .ReceiptAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.PaymentMethodID_Cash Then .ReceiptAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.HasClientReceiptID Then .ReceiptDateTimeDateTimePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.HasClientID Then .VoucherNoTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.HasClientReceiptID Then .VoucherNoTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.NotCash Then .VoucherNoTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.NotGiftVoucher Then .VoucherNoTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify
          If _currentState.PaymentMethodID_Cash Then .VoucherNoTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.HasClientReceiptID Then .Amount_TenderedTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          If _currentState.NotCash Then .Amount_TenderedTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Modify

          ' This is the only control set to DontAllow by state: the edit voucher button is blocked
          ' once a receipt ID exists or when the NotGiftVoucher flag is set.
          If _currentState.HasClientReceiptID Then .Main_EditVoucherNoButton.ControlPermissions.StatePermissionType = Security.PermissionType.DontAllow
          If _currentState.NotGiftVoucher Then .Main_EditVoucherNoButton.ControlPermissions.StatePermissionType = Security.PermissionType.DontAllow

          .ClientIDSelector.ControlPermissions.ApplyPermissionType()
          .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
          .PaymentMethodIDComboBox.ControlPermissions.ApplyPermissionType()
          .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
          .VoucherNoTextTextBox.ControlPermissions.ApplyPermissionType()
          .Amount_TenderedTextBox.ControlPermissions.ApplyPermissionType()
          .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
          .Main_EditVoucherNoButton.ControlPermissions.ApplyPermissionType()
          ' Save gets no state rule above, so after its reset it applies only its other permission
          ' layers, including the modal one set in Main_RefreshControlPermissions.
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "RefreshState")
      End Try
    End Sub

#End Region

#Region " Toolbar & Navigation Buttons "

    ' Navigation Buttons

    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Dim isValid As Boolean = True
      Dim IsSaved As Boolean = True
      Dim data_saved As Boolean = False

      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Allow Then Exit Sub

        ' The binder's pre-save check runs before the hook, so the hook only sees data that
        ' already passed it.
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave( _
                                                          sender, e)
          ' An unsuccessful PreSave result aborts the save, showing its message when it has one.
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            Exit Sub
          End If
        Catch ex As System.Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          Exit Sub
        End Try

        ' The binder's Main_Save result decides everything after it: the close, reload or reset
        ' and the value passed to PostSave.
        isValid = _cfg.DataBinder.Main_Save()

        If isValid Then data_saved = True

        If isValid And IsSaved Then

          If _cfg.IsCloseOnSave Then

            ' Close-on-save wins over the other two modes: it only sets the dialog result, with no
            ' reload.
            _cfg.DialogForm.DialogResult = DialogResult.OK

          ElseIf Not _cfg.IsResetOnSave Then

            ' Reload mode: the saved record's ID is written into the spawn parameters before
            ' Refresh, so the screen reopens the same receipt, which now has an ID, and not a
            ' blank one.
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.ClientReceiptID = .ClientReceiptID

            _cfg.Refresh()

          End If

        End If

        Try
          ' PostSave runs whether or not the save succeeded and receives isValid, so the hook must
          ' check that flag itself.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave( _
                                                    sender, e, isValid)
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        Catch ex As System.Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt\ClientReceipt.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          Exit Sub
        End Try


        ' Reset mode clears the screen only after PostSave. If PostSave throws, the exit above
        ' skips this reset.
        If isValid And IsSaved AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End With

    End Sub

    ''' <summary>
    ''' Cancel sets the dialog result to Cancel straight away. There is no dirty check or
    ''' confirmation, so unsaved edits are dropped.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields

        _cfg.DialogForm.DialogResult = DialogResult.Cancel

      End With
    End Sub

#End Region

  End Class

End Namespace
