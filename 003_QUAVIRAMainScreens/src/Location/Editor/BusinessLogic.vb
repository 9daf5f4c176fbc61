' Drives a location editor screen: keyboard shortcuts, a supplier picker, field-change handlers,
' validation, edit/new state and the save, cancel and delete actions. All work goes through the
' Configuration given to the constructor, which exposes the screen's Fields, DataBinder,
' DialogForm and SpawnParameters. A typical edit flows from a change handler that sets
' DataBinder.IsDirty into Main_RefreshControlPermissions, which combines that flag with
' Main_IsValid to set the save, cancel and delete buttons. RefreshState applies state-level
' permissions separately, depending on whether a LocationID exists. Most handlers route a
' ScreenDataException or any other exception into SetAbortAndClose, and their Finally block passes
' the screen to MainForm.ScreenCriticalError once the abort flag is set.
Option Explicit On
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Screens.Supplier

Namespace Location.Editor
    ''' <summary>
    ''' Holds no screen data itself; every read and write goes through the shared configuration, so
    ''' one instance serves exactly one editor screen.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Returns Nothing if read before the first RefreshState call.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Maps function keys and Alt shortcuts to screen actions; each matched key exits at once,
        ''' so a single key press triggers at most one action.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' F7 and F8 call SelectNextControl with opposite Boolean flags, moving focus
                    ' in opposite directions from the active control.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If
                    ' F12 and F11 only highlight the save or cancel button; the button's own
                    ' action does not run.
                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If
                    ' The comparison binds tighter than And, so this reads as e.Alt And (KeyCode =
                    ' S), with both sides always evaluated.
                    If e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut runs only when the save button's current permission is
                        ' Enabled, so Alt+S cannot save while the button is disabled.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Passes Nothing for sender and args; MainSaveButton_Click does not
                            ' read them and repeats the permission check itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch eEx As ScreenDataException
                ' Forwards the error type, message, parameter text and user-facing message from
                ' the screen data failure to the abort handler.
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                ' Runs on success and on failure alike; the critical-error path starts only when
                ' one of the Catch blocks has set the abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Selector event handlers "

        ''' <summary>
        ''' Opens the supplier selector as a modal dialog and copies the chosen supplier's ID and
        ''' name back into this screen.
        ''' </summary>
        Public Sub SupplierIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Main_IsActive is True when LocationID has no value, meaning a new, unsaved
                ' location; no supplier is preselected.
                Dim s As ScreenResult = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters() With {.Main_IsActive = Not _cfg.Fields.LocationID.HasValue, .SupplierID = Nothing})
                If s.Result <> DialogResult.Cancel Then
                    ' Keeps the previous ID so the change test below can compare it with the new
                    ' one.
                    Dim n As Integer? = .SupplierID
                    ' Suppresses events while the ID and display text are written, so assigning
                    ' the selector's Value does not start the change handler on its own.
                    WFSV.IsSuppressEvents = True
                    .SupplierID = DirectCast(s.Fields, Supplier.Selector.Fields).SupplierID
                    .SupplierIDSelector.Value = DirectCast(s.Fields, Supplier.Selector.Fields).SupplierName
                    WFSV.IsSuppressEvents = False
                    ' A nullable <> yields Nothing when either side is Nothing, and Nothing counts
                    ' as False here, so the two extra clauses catch null-to-value and
                    ' value-to-null changes. For example, n = Nothing and a new ID of 5 passes
                    ' through the second clause, while Nothing on both sides triggers no call.
                    If n <> .SupplierID OrElse (n Is Nothing AndAlso .SupplierID IsNot Nothing) OrElse (n IsNot Nothing AndAlso .SupplierID Is Nothing) Then
                        ' Marks the record dirty and refreshes permissions once, in place of the
                        ' suppressed change event.
                        _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
                    End If
                End If
            End With
        End Sub

#End Region

#Region " Screen event handlers "

        ''' <summary>
        ''' Rebuilds the default stock location list for the current location; this handler does not
        ''' mark the record dirty.
        ''' </summary>
        Public Sub LocationID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Clears the old selection first, so a value from a previous location never
                    ' stays selected.
                    .DefaultStockLocationIDComboBox.SelectedValue = Nothing
                    If .LocationID.HasValue Then
                        .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' Loads the stock locations that belong to this LocationID and caches the
                        ' result in SCREENDATA for later use.
                        SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(, .LocationID)
                        ' A failed load becomes a ScreenDataException, which the Catch below turns
                        ' into an abort and close.
                        If Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM)
                        ' Populates the combo with events suppressed, so filling the list does not
                        ' reach DefaultStockLocationIDComboBox_SelectedValueChanged and mark the
                        ' record dirty.
                        WFSV.IsSuppressEvents = True
                        .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.StockLocationId, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.StockLocationName)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a LocationID there are no stock locations to choose from, so the
                        ' dependency permission disables the combo.
                        .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Like the other field change handlers below, this one flags unsaved changes and then
        ''' recomputes the save, cancel and delete permissions.
        ''' </summary>
        Public Sub AddressTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ContactTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub DepartmentCodeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A toggle of the active flag counts as an edit in the same way as a text change.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub LocationNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub LocationTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RemoteServerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' SupplierIDSelectorButton_Click also calls this directly after writing the supplier with
        ''' events suppressed.
        ''' </summary>
        Public Sub SupplierIDSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Reached on selection changes made outside the suppressed population in
        ''' LocationID_TextChanged.
        ''' </summary>
        Public Sub DefaultStockLocationIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Unknown)
                End With
            Catch eEx As ScreenDataException
                _cfg.SetAbortAndClose(eEx.ErrorType, eEx.Message, , eEx.ParameterText, eEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " General control event handlers "


#End Region

#Region " Main toolbar event handlers "

#End Region

#Region " Main screen methods "

        ''' <summary>
        ''' Recomputes the modal permissions of the save, cancel and delete buttons from the dirty
        ''' flag, Main_IsValid and whether a LocationID exists. Example: a new record with a name
        ''' typed but no location type chosen is dirty but invalid, so save becomes Disabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local in an instance method keeps its value between calls on this object,
            ' so the branch below runs only when the dirty flag has changed since the last call.
            Static current_IsDirty As Boolean
            Dim mainSaveButtonPrevailingPermissionType As PermissionType
            Dim mainCancelButtonPrevailingPermissionType As PermissionType
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                If Me.Main_IsValid = False Then isValid = False
                If isDirty <> current_IsDirty Then
                    current_IsDirty = isDirty
                    If isDirty Then
                        mainSaveButtonPrevailingPermissionType = PermissionType.Disabled
                        mainCancelButtonPrevailingPermissionType = PermissionType.Highlighted
                    Else
                        mainSaveButtonPrevailingPermissionType = PermissionType.Enabled
                        mainCancelButtonPrevailingPermissionType = PermissionType.Enabled
                    End If
                End If
                ' Save is enabled only when there are unsaved changes and the required fields pass
                ' Main_IsValid.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' When the record is clean the cancel button shows its default caption; when it is
                ' dirty the caption reads Cancel.
                If isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand marks C as the mnemonic, matching the Alt+C shortcut in
                    ' KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                ' The delete permission depends only on whether a LocationID exists: Enabled when
                ' it does, Highlighted when it does not.
                If .LocationID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Highlighted
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns False when the location name is Nothing or no location type is selected;
        ''' otherwise returns True.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .LocationNameTextBox.Value Is Nothing Then
                    Return False
                ElseIf Not .LocationTypeIDComboBox.SelectedValue.HasValue Then
                    Return False
                Else
                    Return True
                End If
            End With
        End Function

#End Region

#Region "State"

        ''' <summary>
        ''' Builds the state from LocationID alone; the two flags passed are exact opposites, one
        ''' for a new record and one for an existing one.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .LocationID.HasValue, .LocationID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Resets the three affected controls' state permissions, applies the edit-state rule, then
        ''' applies the results. Resetting first clears an earlier state's restriction, and the
        ''' final Apply calls make the new settings take effect.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .LocationTypeIDComboBox.ControlPermissions.ResetState()

                    ' For an existing location the location type is locked, so it cannot be
                    ' changed after the record is created.
                    If _currentState.Edit Then
                        .LocationTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    .LocationTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch sde As ScreenDataException
                _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, , sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Main toolbar events "

        ''' <summary>
        ''' Saves through the data binder and then closes the dialog, reloads the saved record or
        ''' resets the screen, depending on configuration flags.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim doSave As Boolean = True
            Dim doPostSave As Boolean = True
            Dim wasSaved As Boolean = False
            With _cfg.Fields
                ' Stops here unless the button's current permission is Enabled, which also covers
                ' calls from the Alt+S shortcut.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then ' This is just a safeguard, the control should not be enabled if this condition is not met.
                    Exit Sub
                End If
                ' A False result from PreSave cancels the save before anything is written.
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub
                doSave = _cfg.DataBinder.Main_Save()
                If doSave Then
                    wasSaved = True
                End If
                If doSave And doPostSave Then
                    ' With IsCloseOnSave the dialog returns OK; otherwise, when reset-on-save is
                    ' off, the screen reloads with the current LocationID so the saved record
                    ' reopens in edit state.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf _cfg.IsResetOnSave = False Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.LocationID = .LocationID
                        _cfg.Refresh()
                    End If
                End If
                ' This check is separate from the one above, so when both IsCloseOnSave and
                ' IsResetOnSave are set, the screen is reset as well as closed with OK.
                If doSave And doPostSave AndAlso _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised before Refresh makes the refresh start again without
                    ' setting a LocationID in the spawn parameters.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes the dialog with Cancel; any unsaved changes are discarded without a prompt.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Deletes only after the user answers Yes to the confirmation prompt.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    Dim deleteSuccessful As Boolean = False
                    deleteSuccessful = _cfg.DataBinder.Delete()
                    ' On success the dialog closes with OK; if the delete fails, the screen stays
                    ' open on the same record.
                    If deleteSuccessful = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
