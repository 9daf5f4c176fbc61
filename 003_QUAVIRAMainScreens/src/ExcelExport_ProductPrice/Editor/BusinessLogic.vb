' Runs the export screen's save (export) and cancel actions, its keyboard shortcuts and the
' permissions on its two buttons. Everything goes through the shared Configuration, which gives
' access to the button fields, the dialog form and the CustomMethods that does the export. A save
' click first passes a permission check, then Main_PreSave_Action, which locks both buttons and
' runs the export. On success, Configuration's IsCloseOnSave and IsResetOnSave flags decide
' whether the dialog closes or the screen reloads. Any exception in KeyDown marks the screen to
' abort and close, and is then reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures

Namespace ExcelExport_ProductPrice.Editor

    Public Class BusinessLogic


#Region " Fields "

        Private ReadOnly _cfg As Configuration

#End Region

#Region " Ctor "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region


#Region " Event handlers "

        ''' <summary>
        ''' Handles screen-wide keys. F7 and F8 move focus forward and back, wrapping around the tab
        ''' order. F12 and F11 only highlight the Save and Cancel buttons. Alt+S and Alt+C run the
        ''' matching click handler, but only while that button's current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                        With _cfg.Fields.MainSaveButton
                            If .ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                                .Select()
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End With
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        With _cfg.Fields.MainCancelButton
                            If .ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                                .Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End With
                    End If
                End With
            Catch sdEx As ScreenDataException
                ' A ScreenDataException passes on its own error type, message and user text; any
                ' other exception is recorded as a generic Exception error type. Either way the
                ' Finally block then raises the critical-error handling.
                _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Main Filter Refresh"

        ''' <summary>
        ''' Sets the buttons' modal permissions on every refresh. Save is Enabled only when data is
        ''' available and the date range is valid, and is ReadOnly otherwise. Cancel is always
        ''' Enabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDataCurrentlyAvailable As Boolean = True

                Dim isDateRangeValid As Boolean = True

                ' Static, so the value persists between calls; the block below runs only when the
                ' availability flag differs from the value seen on the last call.
                Static previousIsDataCurrentlyAvailable As Boolean

                Dim runtimePermissionTypeWithData As CloudStreet.WinForms.Security.PermissionType

                Dim runtimePermissionTypeNoData As CloudStreet.WinForms.Security.PermissionType

                If isDataCurrentlyAvailable <> previousIsDataCurrentlyAvailable Then

                    previousIsDataCurrentlyAvailable = isDataCurrentlyAvailable

                    If isDataCurrentlyAvailable Then

                        runtimePermissionTypeWithData = CloudStreet.WinForms.Security.PermissionType.Disabled

                        runtimePermissionTypeNoData = CloudStreet.WinForms.Security.PermissionType.ReadOnly

                    Else

                        runtimePermissionTypeWithData = CloudStreet.WinForms.Security.PermissionType.Enabled

                        runtimePermissionTypeNoData = CloudStreet.WinForms.Security.PermissionType.Enabled

                    End If

                End If

                .MainSaveButton.ControlPermissions.ModalPermissionType = If(isDataCurrentlyAvailable AndAlso isDateRangeValid, CloudStreet.WinForms.Security.PermissionType.Enabled, CloudStreet.WinForms.Security.PermissionType.ReadOnly)

                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            End With

        End Sub

#End Region

#Region " Main Save Button "

        ''' <summary>
        ''' Save handler, wired to the Save button by Controller and also called from Alt+S. The
        ''' save itself is the Excel export done inside Main_PreSave_Action.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim status_DBUpdateSuccess As Boolean = True

            Dim status_PostSave_ActionSuccess As Boolean = True

            Dim hasChildDataChanged As Boolean = False

            With _cfg.Fields

                ' Repeats the permission check because a direct call, such as from the keyboard,
                ' does not go through the button's own enablement.
                If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                    Exit Sub
                End If

                ' A False result means the export failed or was cancelled; Main_PreSave_Action has
                ' already restored the buttons in that case.
                If _cfg.BusinessLogic.Main_PreSave_Action() = False Then Exit Sub

                status_DBUpdateSuccess = True

                hasChildDataChanged = True

                ' IsCloseOnSave defaults to True in Configuration, so by default a successful
                ' export closes the dialog with DialogResult OK.
                If status_DBUpdateSuccess _
                   AndAlso status_PostSave_ActionSuccess Then

                    'Save successful

                    If _cfg.IsCloseOnSave Then
                        'Close on save
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    ElseIf Not _cfg.IsResetOnSave Then

                        _cfg.IsInitialised = False

                        'Reload screen

                        _cfg.Refresh()

                    End If

                End If

                ' If both IsCloseOnSave and IsResetOnSave are True, this refresh also runs after
                ' the DialogResult has been set.
                If status_DBUpdateSuccess _
                AndAlso status_PostSave_ActionSuccess _
                AndAlso _cfg.IsResetOnSave Then

                    'If save successful and reset on save enabled, the configuration should be set to not initialised
                    'prior to screen refresh so that the key screen components are re-initialised

                    _cfg.IsInitialised = False

                    _cfg.Refresh()

                End If

            End With

        End Sub

#End Region

#Region " Main Cancel Button "

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Setting DialogResult on a form shown as a dialog closes it, so Cancel and Alt+C
                ' simply dismiss the screen.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

#End Region

#Region " Helpers "

        ''' <summary>
        ''' Called by Configuration.Refresh only while the screen is not yet initialised, so the
        ''' buttons start with Enabled runtime permissions.
        ''' </summary>
        Friend Sub PostInitialise_Action()

            With _cfg.Fields

                .MainSaveButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                .MainCancelButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            End With

        End Sub

        ''' <summary>
        ''' Runs the export with both buttons made ReadOnly and applied at once. This matters
        ''' because the export's progress callback calls Application.DoEvents, which would otherwise
        ''' let a second click start another export.
        ''' </summary>
        Friend Function Main_PreSave_Action() As Boolean
            With _cfg.Fields
                'Set the screen to a wait cursor
                MousePointerHelper.ShowUIHourGlass()
                .MainSaveButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                .MainCancelButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                Dim clientResult = _cfg.CustomMethods.Export()
                'Set the screen to a normal cursor
                MousePointerHelper.HideUIHourGlass()
                ' On failure, shows any user message and re-enables both buttons. On success they
                ' stay ReadOnly, since the caller then closes or reloads the screen.
                If clientResult.Success = False Then
                    If clientResult.HasMessage Then MessageBoxHelper.ShowOK(clientResult.UserMessage, False)
                    .MainSaveButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    .MainCancelButton.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainCancelButton.ControlPermissions.ApplyPermissionType()
                End If
                Return clientResult.Success
            End With
        End Function


#End Region

    End Class

End Namespace
