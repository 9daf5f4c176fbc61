' Handles user actions for the client statement generation dialog: keyboard shortcuts, choosing a
' client through the selector dialog, enabling Generate once a client is set, and running the
' save. Changes to the client mark the DataBinder dirty and re-run Main_RefreshControlPermissions,
' and RefreshState then resets and reapplies Save's permissions. Save hands validation and the
' database call to DataBinder, then closes the dialog or re-initialises it through
' Configuration.Refresh. Most handlers send exceptions to SetAbortAndClose and let
' MainForm.ScreenCriticalError close the screen.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace ClientStatement.Editor
  Public Class BusinessLogic

#Region " Public Interface "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight the
    ''' Save and Cancel buttons. Alt+S and Alt+C run the click handlers, and each does so only when
    ''' that button's current permission is Enabled. Because = binds tighter than And, the Alt test
    ''' reads as e.Alt And (KeyCode = S).
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Return
          End If

          If e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Return
          End If

          ' Trigger Save
          If e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
            Return
          End If

          If e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Return
          End If

          'Trigger Cancel
          If e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
            Return
          End If

          If e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Return
          End If

        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException carries its own error type, parameters and user message; any other
        ' exception is passed whole.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        ' Runs on every path, so an abort set by either Catch closes the screen through MainForm.
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Main_IsActive is True only for a new statement, one with no ClientStatementID. On any result
    ''' other than Cancel, the ID and name are written with events suppressed so the selector's
    ''' TextChanged handler does not fire mid-update. That handler is then called once, and only if
    ''' the ID changed.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Dim result = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.Main_IsActive = Not _cfg.Fields.ClientStatementID.HasValue, .ClientID = Nothing})
        If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
          Dim oldValue As Integer? = .ClientID
          WFSV.IsSuppressEvents = True
          .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
          .ClientIDSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
          WFSV.IsSuppressEvents = False

          ' Nullable <> yields Nothing when either side is Nothing, so the two extra tests catch a
          ' change to or from no client. For example, old Nothing and new 7 passes on the second
          ' test, while old 7 and new 7 fails all three.
          If oldValue <> .ClientID OrElse (Not oldValue.HasValue AndAlso .ClientID.HasValue) OrElse (oldValue.HasValue AndAlso Not .ClientID.HasValue) Then
            _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
          End If
        End If
      End With
    End Sub

    Public Sub ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Any client edit flags the data as changed, which makes a later Configuration.Refresh
          ' reload the controls.
          _cfg.DataBinder.IsDirty = True

          ' Save's modal permission depends on ClientID, so it is recomputed on every client
          ' change.
          Main_RefreshControlPermissions(UserInteractionType.User)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Set by RefreshState and exposed through CurrentState.
    ''' </summary>
    Private _currentState As State

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The trigger flag evaluates to True. So Save's modal permission is Enabled exactly when
    ''' Main_IsValid passes and ReadOnly otherwise, while Cancel is captioned &amp;Cancel and kept
    ''' Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
      Static modalState As Boolean
      With _cfg.Fields
        Dim triggerControlPermissionRefresh As Boolean = True And True
        Dim normalPermission As PermissionType
        Dim cancelPermission As PermissionType
        Dim isValid As Boolean = True

        If Not Main_IsValid() Then isValid = False

        If triggerControlPermissionRefresh <> modalState Then
          modalState = triggerControlPermissionRefresh
          If triggerControlPermissionRefresh Then
            normalPermission = PermissionType.Hidden
            cancelPermission = PermissionType.ReadOnly
          Else
            normalPermission = PermissionType.Enabled
            cancelPermission = PermissionType.Enabled
          End If

        End If

        If triggerControlPermissionRefresh AndAlso isValid Then
          ' Normal permissions
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If

        If Not triggerControlPermissionRefresh Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      End With
    End Sub

    ''' <summary>
    ''' A statement can be generated only once a client is chosen; no other field is checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If Not .ClientID.HasValue Then
          Return False
        Else
          Return True
        End If
      End With
    End Function

    ''' <summary>
    ''' Add and Edit are always opposites: a missing ClientStatementID means a new statement.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .ClientStatementID.HasValue, .ClientStatementID.HasValue)
      End With
    End Function

    ' View States
    Public Sub RefreshState()
      ' Configuration.Refresh calls this after Main_RefreshControlPermissions. It captures the
      ' Add/Edit state, then resets and reapplies Save's permissions.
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

    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

#Region " BusinessLogic_View Members "

    ''' <summary>
    ''' Every handler reaches Fields, DataBinder and the dialog form through this shared
    ''' Configuration.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#End Region

#End Region

#Region "Public Members"
    ''' <summary>
    ''' Exits early unless Save is Enabled, which guards the Alt+S path and direct calls as well as
    ''' clicks. A False from PreSave stops before any database call. resultExtra stays True, so
    ''' success depends on Main_Save alone.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim resultSaving As Boolean = True
      Dim resultExtra As Boolean = True
      Dim isSuccessful As Boolean = False

      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

        If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

        resultSaving = _cfg.DataBinder.Main_Save

        If resultSaving Then isSuccessful = True

        ' With the defaults set in the Configuration constructor (close on save, no reset), a
        ' successful save sets DialogResult to OK and closes the dialog. With neither flag set,
        ' the screen is re-initialised and refreshed.
        If resultSaving And resultExtra Then
          If _cfg.IsCloseOnSave Then
            CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

        ' Reset-on-save re-initialises separately. Setting IsInitialised to False makes Refresh
        ' reload the controls and makes RefreshControls clear both IDs.
        If resultSaving And resultExtra Then
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Setting DialogResult on the form closes the modal dialog with Cancel.
        CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub

#End Region


  End Class
End Namespace
