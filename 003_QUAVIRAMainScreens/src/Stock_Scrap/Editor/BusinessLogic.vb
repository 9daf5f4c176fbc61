' Drives the stock scrap editor dialog's behaviour: hotkeys, edit tracking, button permissions and
' the save sequence, all reached through the shared Configuration held in _cfg. Edits in the notes
' and quantity boxes mark the DataBinder dirty and recompute permissions, so save becomes
' available only when there are changes and both boxes hold a value. Saving runs the pre-save
' checks and the DataBinder save, then either closes or reloads the dialog, then repopulates
' current stock for the product and location. Each public entry point wrapped in Try turns
' exceptions into an abort-and-close request, then raises the critical screen error.
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace Stock_Scrap.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, giving access to the fields, DataBinder, dialog form and abort
    ''' state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set only by RefreshState; before that call both flags hold the structure default of False.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Hotkey dispatcher, reached through Configuration.KeyDown. F7/F8 move focus backward/forward,
    ''' F12/F11 highlight save/cancel, and Alt+S/Alt+C act like clicking save/cancel, but only when
    ''' that button's current permission is Available. Each matched key exits at once; unmatched
    ''' keys fall through untouched.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          'Assign your desired HotKeys here
          'MDI Form Only Keys: F5,F6,F7,F8,F9,F10,F12
          'TableEditor Form Only: CANNOT BE USED: N, entire Ctrl Key combination
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Exit Sub
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Exit Sub
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
              _cfg.Fields.MainSaveButton.Select()
              ' The button is selected first, moving focus to it as a mouse click would, before
              ' the save handler runs.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
              _cfg.Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With
      Catch ex As ScreenDataException
        ' Screen data errors carry their own type, message, parameter text and user text into the
        ' abort request.
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        ' Any other exception is recorded with a fixed error code and the exception object itself.
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Runs after either catch, so the critical error handling fires once for each failed call.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


#Region " ControlEvents "

    ''' <summary>
    ''' Any text change marks the screen dirty and recomputes permissions, which can enable save and
    ''' switch the cancel caption to "&amp;Cancel".
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Update)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Quantity edits feed the same dirty flag and permission refresh as the notes box.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Update)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region


    ''' <summary>
    ''' Recomputes button permissions from the DataBinder dirty flag and Main_IsValid. Example:
    ''' dirty with both boxes filled gives save Available; a clean screen, or either box Nothing,
    ''' gives Deactivated.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        'Cache Current States
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        If Not Main_IsValid() Then isValid = False

        'Dirty/Change-sensitive Permissions
        Static previousIsDirty As Boolean
        Dim condGroup1True As PermissionType = Nothing
        Dim condGroup1False As PermissionType = Nothing

        If Not isDirty = previousIsDirty Then
          previousIsDirty = isDirty
          If isDirty Then
            condGroup1True = PermissionType.Editable
            condGroup1False = PermissionType.Deactivated
          Else
            condGroup1True = PermissionType.Available
            condGroup1False = PermissionType.Available
          End If
        End If


        '---------------------------------------------------------------------------------------------'
        ' Apply PermissionTypes
        '---------------------------------------------------------------------------------------------'

        'SET Main SAVE/UPDATE Button PermissionType
        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deactivated
        End If

        'Set Main Cancel button text to Close
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        ' Cancel stays Available in both states, so the dialog can always be dismissed.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available
      End With

    End Sub


    ''' <summary>
    ''' Only checks that both values are not Nothing; their content is not inspected here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        If .NotesTextBox.Value Is Nothing Then Return False
        If .StockQtyTextBox.Value Is Nothing Then Return False

        Return True
      End With
    End Function


    ''' <summary>
    ''' Exactly one flag is True: Add when CurrentStockID has no value, Edit when it has one.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Add:=Not .CurrentStockID.HasValue, Edit:=.CurrentStockID.HasValue)
      End With
    End Function


    ''' <summary>
    ''' Called from Configuration.Refresh after the permission refresh; caches the add/edit state,
    ''' then resets and reapplies the save button's permissions.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


#Region " SaveButton Area "

    ''' <summary>
    ''' Save sequence: permission gate, Main_PreSave (False stops here), Main_Save, then close or
    ''' reload, then Main_PostSave, then the optional reset. close is always True, so success alone
    ''' decides the later branches. With the constructor defaults a successful save sets
    ''' DialogResult OK and still goes on to run post-save in this handler.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

      Dim close As Boolean = True
      Dim success As Boolean = True
      Dim postCommit As Boolean = False

      Try

      With _cfg.Fields
        ' Also guards the Enter key path, since this button is bound as the form's AcceptButton.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Available Then
          Exit Sub
        End If

        'PRE-COMMIT: Rules that stop the save.
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

        'COMMIT: Everything here marked with close can affect the starting tab/focus.
        success = _cfg.DataBinder.Main_Save()
        If success Then postCommit = True

        If success And close Then
          ' Close-on-save takes priority; without it and without reset, the screen reloads for the
          ' same stock ID, and clearing IsInitialised makes Refresh reload the controls.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
            _cfg.Refresh()
          End If
        End If

        'POST-COMMIT
        If postCommit Then _cfg.BusinessLogic.Main_PostSave()

        If success And close Then
          ' Reset happens after post-save and, unlike the reload branch above, does not copy
          ' CurrentStockID into SpawnParameters.
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Sets Cancel with no permission or dirty check; also reached through Esc, since this button
    ''' is the form's CancelButton, and through Alt+C.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub


    ''' <summary>
    ''' Runs after a successful save, calling the current-stock populate procedure with the product
    ''' and stock location. On failure it logs non-validation errors, shows the user message in an
    ''' OK box and returns False.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
      With _cfg.Fields
        Dim result As ProcResult
        Dim success As Boolean = True

        '------------------------------------------------------------
        ' RULE: Call RENNONOR Movement Populate Stored procedure
        ' WHEN: Always!!
        '------------------------------------------------------------
        result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, .ProductID, Nothing, .StockLocationID, False)
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If


        Return success
      End With
    End Function

#End Region 'SaveButton Area

  End Class

End Namespace
