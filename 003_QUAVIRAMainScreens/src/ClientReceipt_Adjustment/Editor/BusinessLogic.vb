' Runs the client receipt adjustment editor: keyboard shortcuts, lookups of client and location
' names, the enabling of Save and Cancel, the save sequence and the balance recalculation after a
' save. Edits to amount or date mark the DataBinder dirty and call Main_RefreshControlPermissions,
' which enables Save only when the form is both dirty and valid according to Main_IsValid. A save
' runs DataBinder.Main_PreSave, then CustomMethods.Main_PreSave, then DataBinder.Main_Save, then
' closes or reloads the form, and then runs Main_PostSave. Most handlers send failures to
' SetAbortAndClose and check IsAbortAndClose in Finally to raise the critical screen error.
Imports QUAVIRA.Main.CloudStreet
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Namespace ClientReceipt_Adjustment.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration through which every member reaches the fields, DataBinder,
  ''' CustomMethods, dialog form and spawn parameters.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Holds Nothing until RefreshState first assigns it.
  ''' </summary>
  Private _currentState As State

#Region "Properties"

  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

#End Region

#Region "Initialisation"

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Main Form"

  ''' <summary>
  ''' Alt+S and Alt+C act only while their button holds Write permission, so a disabled Save cannot
  ''' be triggered from the keyboard; F11 and F12 only highlight the buttons.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf (e.Alt And e.KeyCode = Keys.S) Then
          If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write) Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf (e.Alt And e.KeyCode = Keys.C) Then
          If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write) Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      ' The critical error is raised only when a catch above, or earlier code, has set the abort
      ' flag.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Editor Control Event Handlers"

  Public Sub ClientID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        ' Clearing the ID also clears the displayed name, so the name never shows a stale client.
        If (.ClientID.HasValue) Then
          .ClientNameTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME)
        Else
          .ClientNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub LocationID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If (.LocationID.HasValue) Then
          .LocationNameTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Location.Get(False, False, .LocationID, False).GetSingleValue(Of String)(Common.DAL.Silos.Location.Fields.LOCATIONNAME)
        Else
          .LocationNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub ReceiptAmtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        ' Any change to the amount counts as an edit, and permissions are recomputed straight away
        ' so Save can become enabled.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.FieldsOnly)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub ReceiptDateTimeDateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.FieldsOnly)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Main Form Business Rules"

  ''' <summary>
  ''' Derives Save and Cancel availability from the DataBinder's dirty flag and Main_IsValid.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
    With _cfg.Fields

      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True

      If Not Main_IsValid() Then
        isValid = False
      End If

      ' A Static local in an instance method keeps its value between calls, separately for each
      ' BusinessLogic instance.
      Static _wasDirty As Boolean

      If isDirty <> _wasDirty Then
        _wasDirty = isDirty
        Dim PermissionOnClean As PermissionType
        Dim PermissionOnModify As PermissionType
        If isDirty Then
          PermissionOnClean = PermissionType.Edit
          PermissionOnModify = PermissionType.Full
        Else
          PermissionOnClean = PermissionType.Write
          PermissionOnModify = PermissionType.Write
        End If
      End If

      ' Example: the form is dirty but has no payment method, so Main_IsValid is False and Save is
      ' Disabled; once the method is chosen, Save becomes Write.
      If (isDirty AndAlso isValid) Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      ' Cancel stays Write in every case; only its caption changes, being reset while clean and
      ' set to "&Cancel" while dirty.
      If (Not isDirty) Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
    End With
  End Sub

  ''' <summary>
  ''' The checks run in order and stop at the first missing value: payment method, amount, then
  ''' receipt date. Client and location are not required here.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If (Not .PaymentMethodID.HasValue) Then
        Return False
      ElseIf (.ReceiptAmtTextBox.Value Is Nothing) Then
        Return False
      ElseIf (Not .ReceiptDateTimeDateTimePicker.Value.HasValue) Then
        Return False
      Else
        Return True
      End If
    End With
  End Function

#End Region

#Region "State Handling"

  Protected Function GetState() As State
    With _cfg.Fields
      ' The first argument is true when there is no ClientReceiptID and the second when there is
      ' one; only Edit is read below.
      Return New State(Not .ClientReceiptID.HasValue, .ClientReceiptID.HasValue)
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        'Reset all permission states:
        .MainSaveButton.ControlPermissions.ResetState()
        .ReceiptAmtTextBox.ControlPermissions.ResetState()
        .ReceiptDateTimeDateTimePicker.ControlPermissions.ResetState()

        'Main Form:
        If _currentState.Edit Then .ReceiptAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Edit
        If _currentState.Edit Then .ReceiptDateTimeDateTimePicker.ControlPermissions.StatePermissionType = PermissionType.Edit
        If _currentState.Edit Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Edit

        'Apply permissions
        .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
        .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorType.Unexpected, , ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Toolbar event handler"

  ''' <summary>
  ''' Runs only while Save holds Write permission. A False from either pre-save step stops the save
  ''' before Main_Save, with the custom step's message shown if it has one.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim proceed As Boolean = True
    Dim includePostSave As Boolean = True
    Dim saveOccurred As Boolean = False
    With _cfg.Fields
      If (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write) Then
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Exit Sub
          End If
        Catch ex As Exception
          ' An exception from the custom pre-save is logged and ends the save without any data
          ' being written.
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try
        ' After a successful save, IsCloseOnSave closes the dialog with OK. Otherwise, unless
        ' IsResetOnSave is set, the screen reloads the same receipt by copying ClientReceiptID
        ' into SpawnParameters before Refresh.
        proceed = _cfg.DataBinder.Main_Save()
        If (proceed) Then saveOccurred = True
        If proceed And includePostSave Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.ClientReceiptID = .ClientReceiptID
            _cfg.Refresh()
          End If
        End If
        ' Post-save runs after the close or reload above but before the reset refresh below.
        If saveOccurred Then _cfg.BusinessLogic.Main_PostSave()
        ' The reset refresh does not copy ClientReceiptID into SpawnParameters, unlike the reload
        ' above.
        If proceed And includePostSave AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End With
  End Sub

  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Closes without checking the dirty flag or asking the user.
      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End With
  End Sub

#End Region

#Region "Post Save"

  ''' <summary>
  ''' Recalculates the client's balance after a save. It returns False with a message when ClientID
  ''' is empty or the procedure fails.
  ''' </summary>
  Friend Function Main_PostSave() As Boolean
    With _cfg.Fields
      Dim procResult As ProcResult
      Dim success As Boolean

      If Not .ClientID.HasValue Then
        MessageBoxHelper.ShowOK("Post Save Field ClientID is NULL")
        Return False
      End If

      success = True
      procResult = Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)

      If Not procResult.Success Then
        success = False
        ' Only failures that are not validation failures are logged; the user sees the message in
        ' both cases.
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
      End If

      Return success
    End With
  End Function

#End Region


End Class
End Namespace
