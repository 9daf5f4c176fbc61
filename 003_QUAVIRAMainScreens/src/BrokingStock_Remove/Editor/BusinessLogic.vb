Namespace BrokingStock_Remove.Editor
''' <summary>
''' Drives the stock-remove editor: keyboard shortcuts, text-change events, Save/Cancel button
''' states, state refresh, saving and the post-save stock repopulation. Handlers with a Try block
''' report a ScreenDataException with its own error details, and any other exception with code 19.
''' They then escalate through MainForm.ScreenCriticalError whenever the abort flag is set.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stays Nothing until RefreshState first runs.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
#Region "Constructors"
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
#End Region
#Region "Public Methods"
#Region "Form Level"
    ''' <summary>
    ''' F7 moves focus backwards and F8 forwards. F12 and F11 only highlight Save and Cancel. Alt+S
    ''' and Alt+C select and click the button, but only when its current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(.Screen.ActiveControl, False)
                    Exit Sub
                ElseIf e.KeyCode = Keys.F8 Then
                    .SelectNextControl(.Screen.ActiveControl, True)
                    Exit Sub
                ElseIf e.KeyCode = Keys.F12 Then
                    .Fields.MainSaveButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' The click goes through _cfg.BusinessLogic, and MainSaveButton_Click
                        ' repeats the Enabled check itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            ' The check reads the configuration-wide flag, so it also escalates an abort set by an
            ' earlier call.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Every change marks the binder dirty, even when the text returns to its original value, and
    ''' then recomputes the button states.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#Region "Main Button"
    ''' <summary>
    ''' Holds the dirty value seen on the previous refresh, so a change between clean and dirty can
    ''' be detected.
    ''' </summary>
    Private mIsDirty As Boolean
    ''' <summary>
    ''' Save is shown Enabled only when the data is dirty and Main_IsValid passes; otherwise it is
    ''' Hidden. For example, typing a quantity with empty notes gives dirty True and valid False, so
    ''' Save stays Hidden until notes are entered. Cancel is always Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim newCurrentPermissionType As CloudStreet.WinForms.Security.PermissionType, newModalPermissionType As CloudStreet.WinForms.Security.PermissionType
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim mainSaveButtonIsValid As Boolean = True
            If Main_IsValid() = False Then mainSaveButtonIsValid = False
            If isDirty <> mIsDirty Then
                mIsDirty = isDirty
                If isDirty = True Then
                    newCurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    newModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                Else
                    newCurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    newModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If
            End If
            If isDirty = True AndAlso mainSaveButtonIsValid = True Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If
            If isDirty = False Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand marks C as the mnemonic, matching the Alt+C handling in KeyDown.
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End With
    End Sub
    ''' <summary>
    ''' Both a quantity and non-blank notes are required; notes of only spaces fail.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .StockQtyTextBox.Value Is Nothing Then Return False
            If String.IsNullOrWhiteSpace(.NotesTextBox.Value) Then Return False
            Return True
        End With
    End Function
#End Region
#Region "State"
    ''' <summary>
    ''' Exactly one flag is True: Add when there is no CurrentStockID, Edit when there is one.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim Add As Boolean = .CurrentStockID.HasValue = False
            Dim Edit As Boolean = .CurrentStockID.HasValue = True
            Return New State(Add, Edit)
        End With
    End Function
    ''' <summary>
    ''' Recomputes the state first, then resets and reapplies the Save button's permissions.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region
#Region "Save"
    ''' <summary>
    ''' Exits without saving unless Save is Enabled and Main_PreSave succeeds. After a successful
    ''' save, IsCloseOnSave closes the dialog with OK. Otherwise, when not resetting, CurrentStockID
    ''' is handed to SpawnParameters so the refresh reloads the same record. Main_PostSave then
    ''' runs, and IsResetOnSave refreshes the screen without passing the id.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim isMainSaveOK As Boolean = True, isPostSaveOK As Boolean = True
        Dim isDataChanged As Boolean = False
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub
            If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub
            isMainSaveOK = _cfg.DataBinder.Main_Save()
            If isMainSaveOK = True Then isDataChanged = True
            If isMainSaveOK = True And isPostSaveOK = True Then
                If _cfg.IsCloseOnSave = True Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf _cfg.IsResetOnSave = False Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
                    _cfg.Refresh()
                End If
            End If
            If isDataChanged = True Then
                _cfg.BusinessLogic.Main_PostSave()
            End If
            If isMainSaveOK = True And isPostSaveOK = True AndAlso _cfg.IsResetOnSave = True Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Closes with Cancel directly, without checking the dirty state or the button permission.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub
#End Region
#End Region
#Region "Friend Methods"
    ''' <summary>
    ''' Needs a ProductID and returns False with a message, before calling the procedure, when there
    ''' is none. Otherwise it runs Movement_PopulateCurrentStock for that product with its first two
    ''' arguments omitted. On failure it logs only non-validation errors but always shows the user
    ''' message.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            If .ProductID.HasValue = False Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field ProductID is NULL", False)
                Return False
            End If
            Dim isPostSaveOK As Boolean = True
            Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(, , .ProductID)
            If procResult.Success = False Then
                isPostSaveOK = False
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
            End If
            Return isPostSaveOK
        End With
    End Function
#End Region
End Class
End Namespace
