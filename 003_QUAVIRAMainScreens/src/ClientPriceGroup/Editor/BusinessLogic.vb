' Drives the client price group editor's behaviour: keyboard shortcuts, reacting to name edits,
' enabling the Save and Cancel buttons, and running the save and cancel actions. Every
' collaborator is reached through the shared Configuration, whose DataBinder holds the dirty flag
' and does the loading and saving. A text change marks the data dirty and recomputes button
' permissions. Save is enabled only while the data is dirty and the name is set, and a save then
' either closes the dialog or reloads the screen from the saved ID. KeyDown, the text handler and
' RefreshState catch their own exceptions and send them down the screen's abort-and-close path.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Common

Namespace ClientPriceGroup.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

#Region " Current State "

    ''' <summary>
    ''' Last result of GetState, changed only by RefreshState, so it lags behind the loaded ID until
    ''' that runs.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

    Public Sub New(config As Configuration)

      _cfg = config

    End Sub

    'Keys Handler
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

      Try

        With _cfg


          ' F7 and F8 step backward and forward through tab stops, wrapping at the ends through
          ' Configuration.SelectNextControl; other keys fall through untouched.
          If e.KeyCode = Keys.F7 Then

            'Move back a control
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then

            'Move forward a control
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then

            'Highlight Save Button
            .Fields.MainSaveButton.Highlight()
            Exit Sub

          ElseIf e.Alt And e.KeyCode = Keys.S Then

            'Save Button
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EditMode Then
              ' Alt+S runs the same save as a click, but only while the button is in edit mode;
              ' selecting the button first puts focus on it, as a click would.
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

            End If
            Exit Sub

          ElseIf e.KeyCode = Keys.F11 Then

            'Highlight Cancel Button
            .Fields.MainCancelButton.Highlight()
            Exit Sub

          ElseIf e.Alt And e.KeyCode = Keys.C Then

            'Cancel Button
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.EditMode Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)

            End If
            Exit Sub

          End If

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException

        ' Screen data errors carry their own type, parameters and user message; any other
        ' exception is reported with error type 19 and the raw exception.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ErrorType:=19, ErrorException:=ex)

      Finally

        ' Whatever set the abort flag, including either catch above, the screen is handed to the
        ' main form's critical error handling here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    Public Sub ClientPriceGroupNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Any text edit marks the data dirty, even one that restores the original name;
          ' RefreshControls clears the flag again after a load.
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.DataChanged)

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ErrorType:=19, ErrorException:=ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    Private WasDirty As Boolean

    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

      With _cfg.Fields

        Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim IsValid As Boolean = True
        If Not Main_IsValid() Then IsValid = False

        Dim beforeState As PermissionType
        Dim afterState As PermissionType
        If IsDirty <> WasDirty Then

          WasDirty = IsDirty

          If IsDirty Then
            beforeState = PermissionType.ViewMode
            afterState = PermissionType.NoAccess
          Else
            beforeState = PermissionType.EditMode
            afterState = PermissionType.EditMode
          End If

        End If

        Dim SaveState As PermissionType

        ' Save is available only with unsaved changes and a name set; for example, right after a
        ' load the data is clean so Save is NoAccess, and typing a name makes it EditMode.
        If IsDirty AndAlso IsValid Then
          SaveState = PermissionType.EditMode
        Else
          SaveState = PermissionType.NoAccess
        End If

        .MainSaveButton.ControlPermissions.ModalPermissionType = SaveState

        ' Cancel keeps its default caption while clean and reads Cancel with an Alt+C mnemonic
        ' once there are changes; it stays enabled either way.
        If Not IsDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.EditMode

      End With

    End Sub

    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        ' Only a missing name fails validation; no other field is checked.
        If .ClientPriceGroupNameTextBox.Value Is Nothing Then
          Return False
        End If

        Return True

      End With

    End Function

    Protected Function GetState() As State

      ' Exactly one flag is set: Add while no ID is loaded, Edit once one exists.
      Return New State(Add:=(Not _cfg.Fields.ClientPriceGroupID.HasValue),
                              Edit:=(_cfg.Fields.ClientPriceGroupID.HasValue))

    End Function

    Public Sub RefreshState()

      Try

        With _cfg.Fields

          ' Computed after the data is bound, so the state reflects the loaded or newly saved ID;
          ' the Save button's permissions are then reset and reapplied.
          _currentState = GetState()

          'Main Save Button
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ErrorType:=19, ErrorException:=ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim IsValid As Boolean = True
      Dim IsSuccess As Boolean = True
      Dim IsAnyReferencesSuccess As Boolean = False

      With _cfg.Fields

        ' Reached from Alt+S as well as a click, so the button's permission is checked again here.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.EditMode Then
          Exit Sub
        End If

        If Not _cfg.DataBinder.Main_PreSave() Then
          IsValid = False
        End If

        If IsValid Then

          ' IsSuccess stays True when PreSave fails, so IsValid is what stops the follow-up steps.
          IsSuccess = _cfg.DataBinder.Main_Save()
          If IsSuccess Then
            IsAnyReferencesSuccess = True
          End If

        End If

        If IsSuccess And IsValid Then

          If _cfg.IsCloseOnSave Then

            'If the screen is configured to be close on save, close it after save has occured

            _cfg.DialogForm.DialogResult = DialogResult.OK

          ElseIf Not _cfg.IsResetOnSave Then

            ' Reloads on the saved record; for example, a new group saved with ReturnValue 42 gets
            ' ID 42 copied into the spawn parameters, and the uninitialised refresh then loads row
            ' 42 and the state becomes Edit.
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.ClientPriceGroupID = _cfg.Fields.ClientPriceGroupID
            _cfg.Refresh()

          End If

        End If

        If IsSuccess And IsValid Then

          If _cfg.IsResetOnSave Then

            '**NOTE** For the ResetOnSave to work correctly you need to set the spawn parameters to the default creating values or blank

            _cfg.IsInitialised = False
            ' Reloads from the spawn parameters as they stand, so they decide whether the screen
            ' comes back empty or on a record.
            _cfg.Refresh()

          End If

        End If

      End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields

        ' Setting DialogResult closes a modally shown form and reports Cancel; unsaved changes are
        ' dropped without a prompt.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel

      End With

    End Sub

  End Class

  ''' <summary>
  ''' Immutable pair of mode flags; GetState always sets them as opposites.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub
  End Structure

End Namespace
