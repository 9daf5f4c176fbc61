' The client payment editor screen's logic reacts to keys, field edits and button clicks, checks
' that required input is present, and locks or unlocks controls. Each edit handler marks the data
' binder dirty, which drives Main_RefreshControlPermissions (Save and Cancel) and, for client
' changes, RefreshState (input locking). Every step reads and writes the one shared configuration
' object. Most handlers turn a ScreenDataException or any other exception into an abort request on
' that configuration, and then raise the screen's critical error from Finally. Saving runs
' pre-save, save, a custom post-save hook, and then closes, reloads or resets the screen.
Namespace ClientPayment.Editor

  Public Class BusinessLogic
    ''' <summary>
    ''' The screen's shared configuration, supplied once by the constructor. Every fields, data
    ''' binder, custom method, dialog and abort flag access goes through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Snapshot built by GetState. It is assigned only in RefreshState, so it stays Nothing until
    ''' RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Holds the configuration reference without copying or checking it, so a Nothing config fails
    ''' at the first handler call.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      ' Alt+S and Alt+C act only when the matching button is enabled and editable. They select the
      ' button before calling its click handler with Nothing sender and args. F12 and F11 only
      ' highlight the buttons.
      Try
        With _cfg
          If (e.KeyCode = Keys.F7) Then
            ' F7 and F8 move focus away from the active control, F7 passing False and F8 passing
            ' True as the second argument.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf (e.KeyCode = Keys.F8) Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf (e.KeyCode = Keys.F12) Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled_and_Editable Then
              _cfg.Fields.MainSaveButton.Select()
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf (e.KeyCode = Keys.F11) Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled_and_Editable Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message into
        ' the abort request. Any other exception uses error type 19 with the exception itself.
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        ' The check sits in Finally, so it runs whether or not this handler threw. It also fires
        ' if the abort flag was set elsewhere before the key arrived.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub ClientIDSelectorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Opens the client selector as a modal dialog, passing Main_IsActive as True only while no
        ' ClientReceiptID exists yet. A cancelled dialog leaves all fields unchanged.
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration), New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters With {.Main_IsActive = Not _cfg.Fields.ClientReceiptID.HasValue, .ClientID = Nothing})
        If result.Result = DialogResult.Cancel Then Exit Sub

        Dim oldValue = .ClientID
        ' Event suppression stops the two assignments below from raising the selector's change
        ' handler while only half the client data is set. The handler is then called explicitly at
        ' most once.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        .ClientID = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientID
        .ClientIDSelector.Value = CType(result.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientName
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' A plain comparison of two nullable IDs yields Nothing when either side is Nothing, and
        ' the If treats that as false. The two extra clauses catch those cases. For example, old
        ' Nothing and new 5 makes the first clause Nothing and the second True, so the change
        ' handler runs.
        If oldValue <> .ClientID OrElse (oldValue Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (oldValue IsNot Nothing AndAlso .ClientID Is Nothing) Then _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)

      End With
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          If .SalesOrderID IsNot Nothing Then
            ' The location ID and the location name are each read by a separate sales order
            ' lookup. Clearing SalesOrderID clears both, so they never keep values from a previous
            ' order.
            .LocationID = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALELOCATIONID, True)
          Else
            .LocationID = Nothing
          End If

          If .SalesOrderID IsNot Nothing Then
            .LocationNameTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALELOCATIONNAME, True)
          Else
            .LocationNameTextBox.Value = Nothing
          End If

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          ' Marks the data dirty before the permissions refresh, because the Save and Cancel state
          ' below is computed from this flag.
          _cfg.DataBinder.IsDirty = True
          Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Other)
          ' RefreshState follows the permissions refresh so the client selector and its button
          ' lock once a ClientID is present.
          Call RefreshState()

          ' The client balance is recalculated after the state update. A result flagged as a
          ' screen data exception is rethrown and so ends in the abort path. A result with a
          ' message is only shown to the user.
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientBalance(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New QUAVIRA.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub PaymentMethodIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          ' A payment method change only dirties the data and rechecks Save and Cancel. It does
          ' not touch locking state.
          _cfg.DataBinder.IsDirty = True
          Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Other)

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub ReceiptAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          ' An amount change follows the same rule: it marks the data dirty and rechecks the Save
          ' and Cancel buttons.
          _cfg.DataBinder.IsDirty = True
          Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Other)

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    '---------------------------------------------------------------------------------------------------------
    Public Sub ReceiptDateTimeDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields

          ' A date change likewise marks the data dirty and rechecks the Save and Cancel buttons.
          _cfg.DataBinder.IsDirty = True
          Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Other)

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        ' The Static value keeps the dirty flag seen on the previous call of this instance. It
        ' changes only when the current flag differs from it.
        Static previousIsDirty As Boolean
        Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Me.Main_IsValid() Then isValid = False
        Dim permissionTypeNotDirty, permissionTypeDirty As CloudStreet.WinForms.Security.PermissionType
        If currentIsDirty <> previousIsDirty Then
          previousIsDirty = currentIsDirty
          If currentIsDirty Then
            permissionTypeNotDirty = Security.PermissionType.Enabled_and_Locked
            permissionTypeDirty = Security.PermissionType.Disabled
          Else
            permissionTypeNotDirty = Security.PermissionType.Enabled_and_Editable
            permissionTypeDirty = Security.PermissionType.Enabled_and_Editable
          End If
        End If

        ' Save is enabled only when there are unsaved changes and Main_IsValid passes. For
        ' example, a new client with no payment method chosen leaves Save disabled.
        If (currentIsDirty AndAlso isValid) Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled_and_Editable
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        ' While clean, the Cancel button shows its default caption, and while dirty it reads
        ' Cancel with C as the access key. In both cases it stays enabled and editable.
        If (Not currentIsDirty) Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled_and_Editable

      End With
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields

        ' Checks the four required inputs in order and returns False at the first one that is
        ' Nothing. True means all four hold a value.
        If .ClientID Is Nothing Then Return False
        If .PaymentMethodIDComboBox.SelectedValue Is Nothing Then Return False
        If .ReceiptAmtTextBox.Value Is Nothing Then Return False
        If .ReceiptDateTimeDateTimePicker.Value Is Nothing Then Return False

        Return True

      End With
    End Function

    Protected Function GetState() As State
      With _cfg.Fields

        ' The first argument is True for a new payment with no ClientReceiptID yet. The others
        ' record whether a receipt ID and a client ID exist.
        Return New State(
          Not .ClientReceiptID.HasValue,
          .ClientReceiptID.HasValue,
          .ClientID.HasValue,
          .ClientReceiptID.HasValue
        )
      End With
    End Function

    ' ---------------------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Sub RefreshState()
      Try
        With _cfg.Fields

          _currentState = Me.GetState()

          ' Every control's state permission is reset before the rules below set any lock, so a
          ' lock from an earlier state never lingers.
          .MainSaveButton.ControlPermissions.ResetState()
          .ClientIDSelector.ControlPermissions.ResetState()
          .ClientIDSelector_Button.ControlPermissions.ResetState()
          .PaymentMethodIDComboBox.ControlPermissions.ResetState()
          .ReceiptAmtTextBox.ControlPermissions.ResetState()
          .ReceiptDateTimeDateTimePicker.ControlPermissions.ResetState()

          ' A chosen client locks only the client selector and its button.
          If _currentState.HasClientID Then .ClientIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          If _currentState.HasClientID Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          ' An existing receipt locks all four inputs. For example, reopening a saved payment
          ' leaves the client, payment method, amount and date locked.
          If _currentState.HasClientReceiptID Then .ClientIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          If _currentState.HasClientReceiptID Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          If _currentState.HasClientReceiptID Then .PaymentMethodIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          If _currentState.HasClientReceiptID Then .ReceiptAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked
          If _currentState.HasClientReceiptID Then .ReceiptDateTimeDateTimePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled_and_Locked

          .ClientIDSelector.ControlPermissions.ApplyPermissionType()
          .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
          .PaymentMethodIDComboBox.ControlPermissions.ApplyPermissionType()
          .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
          .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()

          ' The Save button is reset and reapplied here but never given a state lock, so its state
          ' comes only from its other permission settings.
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch eData As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(eData.ErrorType, eData.Message, Nothing, eData.ParameterText, eData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim saveResult As Boolean = True
      Dim success As Boolean = True
      Dim saved As Boolean = False

      With _cfg.Fields

        ' Checked again here because Alt+S and direct calls reach this method, not only enabled
        ' button clicks.
        If Not _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled_and_Editable Then Exit Sub
        ' A False pre-save stops the save entirely and skips the post-save hook.
        If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
        saveResult = _cfg.DataBinder.Main_Save()
        If saveResult AndAlso Not saved Then saved = True
        If saveResult AndAlso success Then
          ' Close-on-save sets DialogResult to OK, which closes the modal dialog. Otherwise,
          ' unless reset-on-save is set, the screen reinitialises, with the current
          ' ClientReceiptID placed in the spawn parameters before Refresh.
          If _cfg.IsCloseOnSave Then
            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.ClientReceiptID = .ClientReceiptID
            _cfg.Refresh()
          End If
        End If

        Try
          ' The post-save hook runs even when the save failed and receives that outcome. If the
          ' hook throws, the exception is logged and the method returns, so no reset-on-save
          ' refresh happens.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, saveResult)
          If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try
        ' The reset refresh runs after the post-save hook, whereas the reload for the same record
        ' runs before it. The spawn parameters are left as they were.
        If saveResult AndAlso success AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End With
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------------
    ' DO NOT MODIFY - any changes made in this procedure will be overwritten by SPAudit when re-generated.
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields

        ' Sets DialogResult to Cancel on the dialog form regardless of unsaved changes. No dirty
        ' check or prompt happens here.
        CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel

      End With
    End Sub

  End Class

End Namespace
