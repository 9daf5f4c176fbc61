Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace Stock_Move.Editor
  ''' <summary>
  ''' Each event handler here repeats one error pattern: a ScreenDataException passes its error
  ''' type, message, parameter text and user message into the abort request, any other exception is
  ''' passed whole, and the Finally block reports a critical screen error whenever the abort flag is
  ''' set.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set only by RefreshState, from GetState, and read through CurrentState.
    ''' </summary>
    Private _currentState As State
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Handles screen shortcuts forwarded by Configuration.KeyDown, and each matched key returns at
    ''' once, so one key press performs at most one action. F7 and F8 move focus backward and
    ''' forward through tab stops with wrap-around, F12 and F11 only highlight the Save and Cancel
    ''' buttons, and Alt+S and Alt+C act on them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            .SelectNextControl(.Screen.ActiveControl, False)
            Return
          End If
          If e.KeyCode = Keys.F8 Then
            .SelectNextControl(.Screen.ActiveControl, True)
            Return
          End If
          If e.KeyCode = Keys.F12 Then
            .Fields.MainSaveButton.Highlight()
            Return
          End If
          ' Alt+S selects Save and runs its click handler directly, but only when the button's
          ' current permission is Enabled; otherwise the key is consumed with no effect. The click
          ' handler checks the permission again itself.
          If e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              MainSaveButton_Click(Nothing, Nothing)
            End If
            Return
          End If
          If e.KeyCode = Keys.F11 Then
            .Fields.MainCancelButton.Highlight()
            Return
          End If
          If e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              CancelButton_Click(Nothing, Nothing)
            End If
            Return
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        ' The abort flag is checked in Finally, so a critical-error report follows either catch
        ' branch before the handler returns.
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Any edit to the quantity marks the binder dirty, which makes the next Configuration.Refresh
    ''' reload the controls, and re-evaluates whether Save may be enabled.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.User)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Like the quantity handler, a new destination location marks the data dirty and recomputes
    ''' the Save button's permission.
    ''' </summary>
    Public Sub ToStockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.User)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Save becomes Enabled only while Main_IsValid holds and is otherwise ReadOnly. For example,
    ''' clearing the quantity box leaves its Value Nothing and turns Save ReadOnly. Only the Save
    ''' button's permission is reapplied here; Cancel's modal type is set to Enabled but not applied
    ''' by this method.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        If Main_IsValid() Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Requires both a quantity value and a selected destination location; no range or sign check
    ''' is made on the quantity.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .StockQtyTextBox.Value Is Nothing Then Return False
        If .ToStockLocationIDComboBox.SelectedValue Is Nothing Then Return False
      End With
      Return True
    End Function

    ''' <summary>
    ''' Exactly one flag is True: a missing CurrentStockID means Add, and a present one means Edit.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .CurrentStockID.HasValue, .CurrentStockID.HasValue)
      End With
    End Function

    ''' <summary>
    ''' Recomputes the state, then resets and reapplies the Save button's permissions.
    ''' Configuration.Refresh calls this after Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' This handler has no Try block of its own, so when it is reached through Alt+S, its
    ''' exceptions fall into KeyDown's handlers. Saving stops if Main_PreSave returns False, and
    ''' nothing further happens when Main_Save returns False.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
        If _cfg.DataBinder.Main_Save Then
          ' The Configuration constructor sets IsCloseOnSave to True, so by default a successful
          ' save sets DialogResult to OK, which closes a modal Windows Forms dialog. The other
          ' branch clears IsInitialised so that Refresh reloads the controls from the data.
          If _cfg.IsCloseOnSave Then
            CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
          Else
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Setting DialogResult to Cancel closes the modal dialog without saving anything.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

  End Class
End Namespace
