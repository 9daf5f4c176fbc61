' Handles the Client Statement Notes editor's user actions, reaching every screen part through the
' shared Configuration. Notes edits mark the data binder dirty and recompute button permissions.
' Save validates, runs the custom save method, then closes the dialog with OK or refreshes the
' screen, while Cancel closes it with Cancel. Handlers record any exception as an abort-and-close
' on the configuration and then pass it to the main form's critical-error handling.
Imports CloudStreet
Imports CloudStreet.WinForms.Helpers

Namespace ClientStatement_Process.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#Region "Event Handlers"


    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops; F12 and F11 highlight Save and
    ''' Cancel, while Alt+S and Alt+C run them only when that button has Power permission.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try


        With _cfg
          Select Case True
            Case e.KeyCode = Keys.F7
              _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
              Exit Select
            Case e.KeyCode = Keys.F8
              _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
              Exit Select
            Case e.KeyCode = Keys.F12
              _cfg.Fields.MainSaveButton.Highlight()
              Exit Select
            ' And binds looser than =, so this reads e.Alt And (KeyCode = S); the first true case
            ' wins, so Alt+F7 still takes the F7 case above.
            Case e.Alt And e.KeyCode = Keys.S
              If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Power Then
                ' Cannot simply call Button_Click here, need to simulate user click
                _cfg.Fields.MainSaveButton.Select() ' For our own good
                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
              Exit Select
            Case e.KeyCode = Keys.F11
              _cfg.Fields.MainCancelButton.Highlight()
              Exit Select
            Case e.Alt And e.KeyCode = Keys.C
              If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Power Then
                ' Cannot simply call Button_Click here, need to simulate user click
                _cfg.Fields.MainCancelButton.Select() ' For our own good
                ' CancelButton_Click has no permission check of its own, so this test alone guards
                ' the shortcut.
                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
              Exit Select
          End Select
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' Screen data errors pass their own type, message and texts; any other exception is
        ' recorded under the generic code 21.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(21, , ex)
      Finally
        ' Standard procedure for dealing with critical error. DO NOT DELETE.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Marking the binder dirty makes the next Configuration.Refresh rebind the controls even
          ' when the screen is already initialised.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.IntermediateDataChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(21, , ex)
      Finally
        ' Standard procedure for dealing with critical error. DO NOT DELETE.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Permissions "

    ''' <summary>
    ''' With both flags True, Save gets Power and Cancel shows &amp;Cancel; a False flag would
    ''' disable Save and restore Cancel's default caption. Cancel keeps Power either way.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        Dim isValid As Boolean = True
        Dim negativeCreditLimitPassed As Boolean = True
        Static saveOK As Boolean        'used to maintain state

        If (isValid <> saveOK) Then
          saveOK = isValid
        End If

        If (isValid AndAlso negativeCreditLimitPassed) Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Power
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        If (isValid) Then
          .MainCancelButton.Caption = "&Cancel"
        Else
          .MainCancelButton.ResetCaption()
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Power

      End With

    End Sub

#End Region

#Region " StateMachine"

    ''' <summary>
    ''' Add is True exactly when ClientStatementID has no value and Edit exactly when it has one, so
    ''' one of them is always set.
    ''' </summary>
    Protected Function GetState() As State
      With Me._cfg.Fields
        Return New State(Not .ClientStatementID.HasValue, .ClientStatementID.HasValue)
      End With
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields

          'reinitialise current state
          _currentState = GetState()

          'reset line item's control permissions
          .MainSaveButton.ControlPermissions.ResetState()

          're-apply control permissions
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(21, , ex)
      Finally
        ' Standard procedure for dealing with critical error. DO NOT DELETE.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Main Screen Save and Cancel"


    ''' <summary>
    ''' Runs only if Save has Power and the binder's pre-save validation passes; the custom
    ''' Main_Save does the work, any message it returns is shown, and its Success flag decides what
    ''' follows. An exception is logged and leaves the dialog open.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

      'assume innocence until proven guilty
      Dim methodSaveOK As Boolean = True
      Dim businessLogicSaveOK As Boolean = True
      Dim wasSuccessful As Boolean = False

      With _cfg.Fields

        'Honour button's permission
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Power Then
          Exit Sub
        End If

        'Validation
        If Not _cfg.DataBinder.Main_PreSave() Then
          Exit Sub
        End If

        Try
          'Save custom methods
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
          If (_cfg.CustomMethodResult.HasMessage) Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
          methodSaveOK = _cfg.CustomMethodResult.Success
          If methodSaveOK Then wasSuccessful = True
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

        'protection code prevents Close when saving using method
        If methodSaveOK And businessLogicSaveOK Then
          If _cfg.IsCloseOnSave Then
            CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised forces Refresh to rebind the controls even when nothing is
              ' dirty.
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If

        If methodSaveOK And businessLogicSaveOK Then
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End With
    End Sub


    ''' <summary>
    ''' Sets the dialog result to Cancel without saving or checking for unsaved notes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub

#End Region

  End Class

End Namespace
