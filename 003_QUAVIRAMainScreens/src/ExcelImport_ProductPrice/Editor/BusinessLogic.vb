' Handles the import dialog's keyboard shortcuts, Save and Close clicks, and button permissions.
' It reaches fields, custom methods and the dialog form through the Configuration passed to its
' constructor. Pressing Save checks permission, then runs Main_PreSave_Action. That method
' disables both buttons, runs the custom Import under an hourglass, and re-enables them only on
' failure. On success the dialog either closes with OK or re-initialises through
' Configuration.Refresh, depending on IsCloseOnSave and IsResetOnSave.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Utils
Imports QUAVIRA.Common.Helpers

Namespace ExcelImport_ProductPrice.Editor

Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight the
    ''' buttons. Alt+S and Alt+C call the click handlers directly. Any exception goes to
    ''' SetAbortAndClose, and the Finally block shows the critical error whenever the abort flag is
    ''' set.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then 'previous control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then 'next control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then 'Save
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.S) Then 'Alt + S
                    ' Alt+S runs only while the save button's current permission is Update, so it
                    ' cannot import while the buttons are disabled during or after an import.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then 'Cancel
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.C) Then 'Alt + C
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CacheItemExceptionType.UnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#Region " Main Form Control Permission Handeler "

    ''' <summary>
    ''' The Static flag keeps its value between calls on the same instance. Because both Allowed
    ''' flags are set to True, the save button's modal permission always ends up Update, and the
    ''' cancel button's is always Update.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim fld As Fields = _cfg.Fields

        Static isPreviousAppUpdateAllowed As Boolean
        Dim isAppUpdateAllowed As Boolean = True
        Dim isAppTransactionsAllowed As Boolean = True

        If isAppUpdateAllowed <> isPreviousAppUpdateAllowed Then
            isPreviousAppUpdateAllowed = isAppUpdateAllowed

            Dim grid_PermissionType As PermissionType = If(isAppUpdateAllowed, PermissionType.Visible, PermissionType.Update)
            Dim button_PermissionType As PermissionType = If(isAppUpdateAllowed = True, PermissionType.Disabled, PermissionType.Update)
        End If

        If (isAppUpdateAllowed = True) AndAlso (isAppTransactionsAllowed = True) Then
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update
        Else
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update
    End Sub
#End Region



#Region "Main Pane"

#Region " MainSaveButton "

    ''' <summary>
    ''' The steps run in this order: permission check, then the import. Because isRecordSaved and
    ''' isPostDBSaveActionSuccess stay True, a successful import leads only to the close or reset
    ''' branches. With the defaults (IsCloseOnSave True, IsResetOnSave False), the dialog closes
    ''' with OK.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isRecordSaved As Boolean = True
        Dim isPostDBSaveActionSuccess As Boolean = True
        Dim doResetFields As Boolean = False
        With _cfg.Fields

            '2. Check save button permissions...
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Update Then
                Exit Sub
            End If

            '1. Run pre database save actions.
            If _cfg.BusinessLogic.Main_PreSave_Action = False Then
                Exit Sub
            End If

            '4. Save data to database.
            isRecordSaved = True

            '5. Run post databse save actions.
            doResetFields = True

            '6. Reset / clear screen fields.. Only if..
            '	:Record Saved
            '	:Post DB Save returns True
            If (isRecordSaved = True) And (isPostDBSaveActionSuccess = True) Then
                'set dialog result (and do nothing)
                If _cfg.IsCloseOnSave Then
                    ' Assigning a DialogResult other than None to a form shown with ShowDialog
                    ' closes that form.
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    'close screen
                Else
                    If Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Refresh with IsInitialised False clears the progress box and reruns
                        ' PostInitialise_Action, which puts both buttons back to Update.
                        _cfg.Refresh()
                    End If
                End If
            End If

            If (isRecordSaved = True) And (isPostDBSaveActionSuccess = True) Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub

#End Region

#Region " CancelButton "
    ''' <summary>
    ''' Unlike Alt+C, a direct click reaches this handler with no permission check.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    End Sub
#End Region

#End Region


    ' Re-runnable processing, everytime controls change permissions.
    Friend Sub PostInitialise_Action()
        With _cfg.Fields
            ' Always allow certain buttons
            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Update
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Update
        End With
    End Sub

    ''' <summary>
    ''' Returns the import's Success flag. The buttons are disabled and applied at once, so the
    ''' change takes effect before the import runs. On success they stay disabled until a Refresh
    ''' reruns PostInitialise_Action or the dialog closes.
    ''' </summary>
    Friend Function Main_PreSave_Action() As Boolean

        With _cfg.Fields

            MousePointerHelper.ShowUIHourGlass()
            'Disable the save and cancel buttons while we perform the import
            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()

            'Call the import method
            Dim methodResult As ICustomMethodResult = _cfg.CustomMethods.Import()
            MousePointerHelper.HideUIHourGlass()

            ' On failure, any user message is shown and both buttons are restored, so the user can
            ' retry or close.
            If (methodResult.Success = False) Then
                If methodResult.HasMessage Then MessageBoxHelper.ShowOK(methodResult.UserMessage, False)
                'Enable the save and cancel buttons again
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Update
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Update
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
            End If

            Return methodResult.Success
        End With

    End Function

End Class

End Namespace
