' Drives the move-stock editor's behaviour: keyboard shortcuts, reactions to field edits, Save and
' Cancel button permissions, and the save sequence. Every change handler first marks the data
' binder dirty and then calls Main_RefreshControlPermissions, which reads that flag together with
' Main_IsValid to decide whether Save is offered. Choosing a source location reloads and clears
' the destination combo, so the destination has to be picked after the source. Handlers turn
' failures into the configuration's abort-and-close state, and their Finally blocks raise the
' critical-error screen whenever that state is set, so exceptions do not escape to the form.
Namespace BrokingStock_Move.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, through which every method here reaches the fields, data
    ''' binder, dialog form and abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState; until then it holds the default State with both flags False.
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
    ''' Maps keys to form actions: F7 and F8 move focus backward and forward through tab stops, F11
    ''' and F12 call Highlight on Cancel and Save, and Alt+C and Alt+S act as clicks only when that
    ''' button's current permission is Enabled, selecting the button first. Other keys fall through
    ''' with no effect.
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
                        ' Sender and event args are passed as Nothing because the click handler
                        ' reads neither.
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

            ' Screen data errors pass their own error type, parameter text and user message into
            ' the abort state; any other exception goes to the general catch below with code 19.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(19, , ex)

        Finally

            ' Runs whether or not an exception occurred, so the critical-error screen appears
            ' whenever the abort flag is set by this point.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try


    End Sub

    ''' <summary>
    ''' Any edit to the quantity counts as a change; the value itself is judged only by Main_IsValid
    ''' during the permission refresh.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Dirty has to be set before the refresh, because Main_RefreshControlPermissions
                ' reads IsDirty to decide whether Save is shown.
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

#Region "Dropdowns"

    ''' <summary>
    ''' Source location change: clears the destination, then, if a source is chosen, loads that
    ''' source's stock locations into the destination combo and enables it; with no source the
    ''' destination is disabled. Either way the destination ends up empty, so Main_IsValid returns
    ''' False until a new destination is picked.
    ''' </summary>
    Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Clearing first keeps a destination that belonged to the previous source from
                ' staying selected.
                .ToStockLocationIDComboBox.SelectedValue = Nothing

                If .LocationIDComboBox.SelectedValue.HasValue = True Then

                    .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                    SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(, .LocationIDComboBox.SelectedValue)

                    ' A failed lookup is wrapped in a ScreenDataException built from the lookup
                    ' result, so the catch below aborts the screen.
                    If SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success = False Then
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM)
                    End If

                    ' Events are suppressed while the combo is repopulated, so its own
                    ' SelectedValueChanged handler does not run during the load.
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

                    .ToStockLocationIDComboBox.Initialize(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                Else

                    .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                End If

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

    ''' <summary>
    ''' The destination change only marks the data dirty and refreshes permissions; whether the form
    ''' is complete is decided by Main_IsValid.
    ''' </summary>
    Public Sub ToStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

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

#Region "Main Button"

    ''' <summary>
    ''' Dirty value seen on the previous call to Main_RefreshControlPermissions, compared with the
    ''' current one to detect a change.
    ''' </summary>
    Private mIsDirty As Boolean
    ''' <summary>
    ''' Sets the Save and Cancel buttons from the binder's dirty flag and form validity. Save's
    ''' modal permission is Enabled only when the form is both dirty and valid, otherwise Hidden;
    ''' for example, a dirty form with no destination hides Save. Cancel is always enabled and shows
    ''' "&amp;Cancel" while dirty, reverting to its default caption once clean.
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
                ' The ampersand makes C the mnemonic, matching the Alt+C shortcut handled in
                ' KeyDown.
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End With

    End Sub

    ''' <summary>
    ''' True only when a quantity is entered and both source and destination locations are selected;
    ''' the first missing value returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .StockQtyTextBox.Value Is Nothing Then Return False
            If .LocationIDComboBox.SelectedValue.HasValue = False Then Return False
            If .ToStockLocationIDComboBox.SelectedValue.HasValue = False Then Return False

            Return True

        End With

    End Function

#End Region

#Region "State"

    ''' <summary>
    ''' Derives the mode from CurrentStockID: no value gives Add and a value gives Edit, so exactly
    ''' one flag is True.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Dim Add As Boolean = .CurrentStockID.HasValue = False
            Dim Edit As Boolean = .CurrentStockID.HasValue = True

            Return New State(Add, Edit)


        End With

    End Function

    ''' <summary>
    ''' Caches the new state, then resets and reapplies Save's permissions so the button reflects
    ''' the permission types set earlier in the refresh.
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
    ''' Save sequence: stop unless Save is Enabled, run the pre-save checks, save, and on success
    ''' either close with OK (the default, because IsCloseOnSave starts True) or reload the screen
    ''' for the same stock, then run post-save and an optional reset. A failed pre-save stops
    ''' everything; a failed save skips post-save and leaves the dialog as it is.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim isMainSaveOK As Boolean = True, isPostSaveOK As Boolean = True
        Dim isDataChanged As Boolean = False

        With _cfg.Fields

            '0. check that Save is active ... if not, don't proceed
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub


            '1. call pre-save events (including grid pre-save validation) 
            If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub

            '2. execute proc
            isMainSaveOK = _cfg.DataBinder.Main_Save()

            If isMainSaveOK = True Then isDataChanged = True

            '3. setting dialog result, calling post-save events or refresh screen)
            If isMainSaveOK = True And isPostSaveOK = True Then

                ' DialogResult is set here, but the post-save step below still runs in this same
                ' call.
                If _cfg.IsCloseOnSave = True Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK

                ElseIf _cfg.IsResetOnSave = False Then

                    ' Clearing IsInitialised makes Refresh reload the controls, and copying
                    ' CurrentStockID into the spawn parameters first keeps the reload on the same
                    ' stock record.
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
                    _cfg.Refresh()

                End If

            End If

            '4. call post save events (only after a successful save)
            If isDataChanged = True Then
                ' Main_PostSave reports its own failures to the user by message box.
                _cfg.BusinessLogic.Main_PostSave()
            End If

            ' With IsResetOnSave True, the screen is reloaded only after post-save has run.
            If isMainSaveOK = True And isPostSaveOK = True AndAlso _cfg.IsResetOnSave = True Then

                _cfg.IsInitialised = False
                _cfg.Refresh()

            End If

        End With

    End Sub

    ''' <summary>
    ''' Only sets DialogResult to Cancel; no dirty check or confirmation prompt is made.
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
    ''' Runs the current-stock population procedure for the field's ProductID after a save. Without
    ''' a ProductID it shows a message and returns False without calling the procedure. When the
    ''' procedure fails, its user message is shown and the method returns False; otherwise it
    ''' returns True.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean

        With _cfg.Fields

            '0. Check whether we can do a post save at all 
            If .ProductID.HasValue = False Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field ProductID is NULL", False)
                Return False
            End If
            Dim isPostSaveOK As Boolean = True

            '1. exec proc 
            Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(, , .ProductID)

            If procResult.Success = False Then

                isPostSaveOK = False

                ' Validation failures are shown to the user but not logged; other failures are
                ' also logged.
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If

                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)

            End If

            '2. Return flag=True to indicate that there was no error
            Return isPostSaveOK

        End With

    End Function

#End Region

End Class
End Namespace
