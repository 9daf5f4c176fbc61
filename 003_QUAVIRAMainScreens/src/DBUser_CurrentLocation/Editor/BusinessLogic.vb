' Handles the user's actions on the current-location editor: form shortcut keys, changes to the
' location combobox, and the Save and Cancel buttons. Each action goes through the shared
' Configuration, which holds the Fields, the DataBinder and the dialog form. Changing the location
' marks DataBinder.IsDirty, and Main_RefreshControlPermissions then makes Save editable only while
' that flag is set. A successful save either closes the dialog with OK or reinitialises the screen
' and calls Configuration.Refresh to reload it. Each handler sends exceptions to SetAbortAndClose,
' and its Finally block shows the critical-error screen whenever the abort flag is set.
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Settings.SHARED
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers


Namespace DBUser_CurrentLocation.Editor

  ''' <summary>
  ''' Class that contains all the screen's business logic.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class BusinessLogic

    ''' <summary>
    ''' Assigned once in the constructor and shared with DataBinder and Controller, so every handler
    ''' reads the same fields and dirty flag.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState and exposed read-only through CurrentState.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub


#Region "Control Interaction Procedures"

    ''' <summary>
    ''' Handles the various form level key commands, including next/previous control, save and cancel.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub KeyDown(e As KeyEventArgs)

      Try


        With _cfg

          ' F7 moves focus backward and F8 forward; SelectNextControl wraps, so going back from
          ' the first tab stop lands on the last.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)

          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 and F11 only highlight their buttons; Alt+S and Alt+C are the keys that act.
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' The shortcut does nothing while Save is not editable, for example before any change
            ' has been made. This matches the check at the top of MainSaveButton_Click.
            If CType(.Fields.MainSaveButton, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.EDITABLE Then
              CType(.Fields.MainSaveButton, Control).Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If


          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If CType(.Fields.MainCancelButton, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.EDITABLE Then
              CType(.Fields.MainCancelButton, Control).Select()
              ' Sets DialogResult to Cancel, which closes the dialog without saving.
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' ScreenDataException carries the data layer's error type, parameter text and user
        ' message; any other exception is treated as a critical screen error.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError,, exception:=ex)
      Finally

        ' This runs in Finally, so the error screen appears whether the flag was set by one of
        ' these catches or by a call made inside the Try.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If


      End Try

    End Sub


    ''' <summary>
    ''' Handles the changing of the Current Location Combobox
    ''' </summary>
    ''' <remarks></remarks>
    Sub CurrentLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          ' Every selection change marks the screen dirty. RefreshControls resets IsDirty to False
          ' after loading, so values it sets while loading leave the screen clean.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.CONTROL_DATA_CHANGE)
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError,, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region "Control Permissions"
    ''' <summary>
    ''' Holds the IsDirty value seen on the previous call to Main_RefreshControlPermissions.
    ''' </summary>
    Dim prevIsDirty_SV As Boolean

    ''' <summary>
    ''' Recomputes the Save and Cancel permissions from DataBinder.IsDirty. It is called after a
    ''' combobox change and during a full Configuration.Refresh.
    ''' </summary>
    Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        '-----------------------------

        Dim isRefreshControls As Boolean = True

        If Not isDirty = prevIsDirty_SV Then

          prevIsDirty_SV = isDirty

        End If

        '-----------------------------

        If isDirty AndAlso isRefreshControls Then
          ' For example, picking a location sets IsDirty to True and Save becomes editable. After
          ' a successful save, Main_Save clears IsDirty and the next refresh makes Save read-only.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.EDITABLE
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.READ_ONLY
        End If

        '-----------------------------
        'Cancel


        If Not isDirty Then
          ' A clean screen shows Cancel's default caption and a dirty one shows "&Cancel", which
          ' gives the Alt+C accelerator. Cancel stays editable either way, so the dialog can
          ' always be closed.
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.EDITABLE

      End With
    End Sub
#End Region


    ''' <summary>
    ''' Add is true when there is no DBUserID and Edit when there is one, so exactly one of the two
    ''' is set.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields
        Return New State(Not .DBUserID.HasValue, .DBUserID.HasValue)
      End With

    End Function

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Called near the end of Configuration.Refresh. It recalculates the state, then resets and
    ''' reapplies the Save button's permissions.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError,, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#Region "Business Layer Interaction Procedures"

    ''' <summary>
    ''' Handles attempted saving of the screen data 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim isSaved As Boolean = True
      Dim isProceed As Boolean = True
      Dim isSavedChanges As Boolean = False

      Dim screenFields = _cfg.Fields

      ' Clicks that arrive while Save is read-only are ignored. This covers the mouse, Enter
      ' through the form's AcceptButton, and Alt+S.
      If CType(screenFields.MainSaveButton, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.EDITABLE _
      Then


        ' If validation fails, the method returns before any data-layer call; Main_PreSave has
        ' already shown its messages.
        If Not _cfg.DataBinder.Main_PreSave() Then
          Exit Sub
        End If
        
        ' On failure, Main_Save has already shown the error and returns False. Nothing below runs,
        ' so the dialog stays open with the user's choice.
        isSaved = _cfg.DataBinder.Main_Save()

        If isSaved Then
          isSavedChanges = True
        End If


        If isSaved And isProceed Then

          ' IsCloseOnSave is True by default, so a normal save ends the dialog with OK.
          If _cfg.IsCloseOnSave Then
            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
          Else
            ' Otherwise the same user is reloaded. Clearing IsInitialised makes RefreshControls
            ' take DBUserID from SpawnParameters, which is updated first with the id returned by
            ' the save.
            If Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.DBUserID = screenFields.DBUserID
              _cfg.Refresh()

            End If

          End If


        End If

        If isSaved And isProceed Then

          ' Reset mode reloads from the existing SpawnParameters without copying the saved id into
          ' them.
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()

          End If

        End If


      End If

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' On a modal form, setting DialogResult closes it; unsaved changes are not checked.
        CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
      End With
    End Sub

#End Region


  End Class

End Namespace
