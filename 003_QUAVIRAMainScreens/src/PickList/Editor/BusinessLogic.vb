Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Imports QUAVIRA
Imports QUAVIRA.Cache
Imports QUAVIRA.Cache.ITEM_INFOSTRUCT
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DataManager
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Macros
Imports QUAVIRA.Common.structures
Imports QUAVIRA.Enums.SCREENDATASTRUCT
Imports QUAVIRA.Main.Screens.Common

Namespace PickList.Editor
''' <summary>
''' Drives the pick list editor. Every edit marks the data dirty, the save and cancel buttons are
''' kept in step with the dirty and valid state, and save, cancel and shortcut keys are handled
''' here.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

#Region "Constants"

    '''This variable resets any changes in state if another field gets changed that could impact the IsValid function.
    '''Otherwise, buttons can remained "enabled" after changing an option that invalidates the save.
    '''This variable is not meant to serve as a hard trigger of a state change.  Use RefreshState() to change state on necessary changes.
    Private IsDirty_memory As Boolean
    ''' <summary>
    ''' Set only by RefreshState. It is Add when there is no PickListID and Edit when there is one.
    ''' </summary>
    Dim _currentState As State
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region "Construction and Destruction"

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Window Events"

    ''' <summary>
    ''' F7 and F8 move focus back and forward. F11 and F12 only highlight cancel and save, while
    ''' Alt+C and Alt+S press them. Any failure aborts and closes the screen.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    ' False moves backward through the tab order, wrapping from the first control
                    ' to the last.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf (e.KeyCode = Keys.F8) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf (e.KeyCode = Keys.F12) Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    ' The shortcut acts only when the button has Edit permission, so Alt+S cannot
                    ' save while the save button is held back as unchanged or invalid.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainSaveButton.Select()
                        ' Sender and event args are Nothing here; the handler reads neither.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf (e.KeyCode = Keys.F11) Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' All four editing handlers do the same thing. Any change marks the data dirty and recomputes
    ''' button permissions, so a change that makes the form invalid takes save away again.
    ''' </summary>
    Public Sub FromLocationIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Modal)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Modal)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ToLocationIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Modal)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub PopulateWithSuggestionCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Modal)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "State Maintenance Functions"

    ''' <summary>
    ''' Save gets Edit only when the data is both dirty and valid, and Disabled otherwise. Cancel
    ''' always stays Edit.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim nextFocusPermission As PermissionType
        Dim saveButtonPermission As PermissionType
        Dim currentIsDirty As Boolean
        Dim currentIsValid As Boolean

        '---Set references to the local system variables
        currentIsDirty = _cfg.DataBinder.IsDirty
        currentIsValid = True

        '---Get the current Is Valid
        If (Not Main_IsValid()) Then currentIsValid = False 'If anything is invalid, the IsValid flag is altered

        '---Implement Changes from Click Based Upon Current Dirty
        'If the system dirty flag just changed states from the last time this code was hit, change button permissions accordingly
        If (currentIsDirty <> IsDirty_memory) Then

            'Assign the base resulting button permissions
            IsDirty_memory = currentIsDirty
            If (currentIsDirty = True) Then
                nextFocusPermission = PermissionType.Zoomable
                saveButtonPermission = PermissionType.Defaultable
            Else
                nextFocusPermission = PermissionType.Edit
                saveButtonPermission = PermissionType.Edit
            End If
        End If


        'Change Save Permission Based On Is Valid
        If ((currentIsDirty = True) AndAlso currentIsValid = True) Then
            ' Example: a from location is chosen but no to location. The data is dirty but not
            ' valid, so save stays Disabled.
            _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
            _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If (currentIsDirty = False) Then
            ' With nothing changed, the caption goes back to its default.
            _cfg.Fields.MainCancelButton.ResetCaption()
        Else
            ' The ampersand makes C the mnemonic, matching the Alt+C shortcut in KeyDown.
            _cfg.Fields.MainCancelButton.Caption = "&Cancel"
        End If
        _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
    End Sub

    ''' <summary>
    ''' Stock type, from location and to location are all required. Notes and the suggestion
    ''' checkbox are not checked. The first missing value returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            If (Not .StockTypeID.HasValue) Then
                Return False
            ElseIf (Not .FromLocationIDComboBox.SelectedValue.HasValue) Then
                Return False
            ElseIf (Not .ToLocationIDComboBox.SelectedValue.HasValue) Then
                Return False
            End If
            Return True

        End With
    End Function

#End Region

#Region "Multiple Control Functions"

    Protected Function GetState() As State

        With _cfg.Fields

            ' The two flags are always opposite: no PickListID means Add, and an existing one
            ' means Edit.
            Return New State(Not .PickListID.HasValue, .PickListID.HasValue)

        End With
    End Function

    Sub RefreshState()

        Try
            With _cfg.Fields

                _currentState = GetState()

                ' The state is taken first, then the save button's permission is reset and
                ' reapplied.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Reached from a click, from Enter through AcceptButton, and from Alt+S.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim saveSuccess As Boolean = True
        Dim isValid As Boolean = True
        Dim savedData As Boolean = False

        With _cfg.Fields

            'Handle save button even if control was not dirty
            'Disabled buttons will always return Zoomable, since they cannot be modal
            '    Modal permission cannot be set when in defaultable or zoomable permission state
            If (Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit) Then Return

            'If the pre-save validation doesn't succeed, don't save anything.
            If Not _cfg.DataBinder.Main_PreSave() Then Return
            ' Reached only when the button has Edit permission and the pre-save checks passed. A
            ' failed save leaves the screen open and does not refresh it.
            saveSuccess = _cfg.DataBinder.Main_Save()

            'Record that the data was saved
            If saveSuccess = True Then savedData = True

            'Close the screen if the save was successful and this property is set.
            If saveSuccess And isValid Then
                ' Close on save sets OK. With neither flag set, the screen is reinitialised and
                ' refreshed once. Reset on save refreshes once in the block below, even when
                ' closing.
                If (_cfg.IsCloseOnSave) Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf (_cfg.IsResetOnSave = False) Then
                    ' Clearing IsInitialised makes Refresh reload the controls from the data
                    ' binder.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

            If saveSuccess And isValid Then
                If (_cfg.IsResetOnSave) Then
                    'Pick List Editor form to reset as well as close
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Sets Cancel without saving, whether or not the data is dirty.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            'Kill the screen
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel

        End With
    End Sub

#End Region

End Class
End Namespace
