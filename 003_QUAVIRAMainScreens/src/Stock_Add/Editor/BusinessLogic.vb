' Runs the stock add dialog: keyboard shortcuts, change handlers for the five input fields,
' enabling of the Save button, and the save, post-save and cancel flow. Each change handler marks
' the shared data binder dirty and calls Main_RefreshControlPermissions, which enables Save only
' when the binder is dirty and Main_IsValid finds every field filled. Choosing a location reloads
' the stock-location list from the data layer, with the global event-suppression flag set around
' the reload. Saving runs pre-save, save and post-save, then closes or re-initialises the screen
' as the configuration directs. Handler errors become an abort-and-close request on the shared
' Configuration, which each Finally block passes to MainForm.ScreenCriticalError.
Imports QUAVIRA.Common.Structures

Namespace Stock_Add.Editor

    ''' <summary>
    ''' Business logic for the Stock Add editor screen
    ''' </summary>
    Public Class BusinessLogic

#Region " Declarations "

        ''' <summary>
        ''' Shared screen configuration through which every method reaches the fields, data binder,
        ''' dialog form and abort state; this class holds no other link to the screen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, so it and CurrentState stay Nothing until RefreshState has
        ''' run at least once.
        ''' </summary>
        Private _currentState As State

#End Region

#Region " Properties "

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' The configuration is stored without checks; a Nothing value would fail on the first
            ' handler call rather than here.
            _cfg = config
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Handles the screen's keyboard shortcuts.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Each matched branch ends with Exit Sub, so one key event triggers at most one
            ' shortcut; keys that match nothing fall through and do nothing.
            Try

                With _cfg

                    '------------------------------------------------------
                    ' Global shortcut keys

                    If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                        ' F7 and F8 differ only in the second argument to SelectNextControl, False
                        ' for F7 and True for F8, moving focus away from the active control.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub

                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub

                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                        ' F12 only highlights the Save button; saving from the keyboard happens
                        ' through Alt+S below.
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub

                    ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.S) Then
                        ' Alt+S saves only when Save is currently Enabled, the same check
                        ' MainSaveButton_Click makes itself; selecting the button first moves
                        ' focus onto it before the save handler runs with no sender or event args.
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub

                    ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
                        ' Alt+C mirrors Alt+S for the Cancel button, closing the dialog with a
                        ' Cancel result when the button is Enabled.
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    End If

                    ' End of Global key definitions
                    '-----------------------------------------------------------
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user-facing
                ' message, so these are passed straight through to the abort request.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                ' Any other exception is recorded with the fixed error type 19 and the exception
                ' object itself instead of a message.
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                ' Finally runs on every exit path, including the Exit Sub branches, so whenever
                ' the configuration holds an abort request the screen's critical error handling
                ' runs.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End Sub

        Public Sub LocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' The stock location is cleared before anything else, so a value chosen under
                    ' the previous location never stays selected; with no location the combo
                    ' remains empty and disabled.
                    .StockLocationIDComboBox.SelectedValue = Nothing

                    If .LocationIDComboBox.SelectedValue.HasValue Then
                        .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                        ' Loads the stock locations for the chosen location into the SCREENDATA
                        ' cache item; an unsuccessful result is thrown as a ScreenDataException
                        ' and ends in abort-and-close below.
                        SCREENDATA.StockLocationIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
                        If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM)
                        ' The global suppression flag is raised only for the Initialize call and
                        ' lowered straight after it.
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        ' Fills the combo from the cached data, passing the stock location ID
                        ' field and then the name field.
                        .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        ' This sets the dependency permission, which is separate from the modal
                        ' permission that Main_RefreshControlPermissions sets on the Save button.
                        .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Set the dirty flag
                    _cfg.DataBinder.IsDirty = True


                    ' Refresh the control permissions 
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Automatic)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Like the other plain field handlers, any product change marks the screen dirty and
        ''' re-evaluates the Save and Cancel buttons.
        ''' </summary>
        Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set the dirty flag
                    _cfg.DataBinder.IsDirty = True

                    ' Refresh the control permissions 
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Automatic)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Every text change in the quantity box, including each keystroke, marks the screen dirty
        ''' and refreshes the buttons.
        ''' </summary>
        Public Sub StockQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set the dirty flag
                    _cfg.DataBinder.IsDirty = True

                    ' Refresh the control permissions 
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Automatic)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Note edits follow the same mark-dirty and refresh pattern as the other fields.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set the dirty flag
                    _cfg.DataBinder.IsDirty = True

                    ' Refresh the control permissions 
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Automatic)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Covers stock location changes made by the user after the list has been loaded for the
        ''' chosen location.
        ''' </summary>
        Public Sub StockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set the dirty flag
                    _cfg.DataBinder.IsDirty = True

                    ' Refresh the control permissions 
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Automatic)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Main Button Methods "

        ''' <summary>
        ''' Method to set the status of all the controls - Abstraction of Button permission refresh methods
        ''' </summary>
        ''' <param name="userInteractionType"></param>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

            '------------------------------------------------------------------------
            '  Main Save Button:
            '------------------------------------------------------------------------
            ' Sets the Modal permission of the Main Save Button according to
            ' whether the screen is dirty and all required values are present.
            '------------------------------------------------------------------------
            Dim isDirty As Boolean
            ' Static, so the dirty value from the previous call on this instance is kept between
            ' calls.
            Static wasDirty As Boolean
            Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
            Dim finalPermissionType As CloudStreet.WinForms.Security.PermissionType

            With _cfg.Fields

                '------------------------------------------------------------------------
                '  Main Save Button:
                '------------------------------------------------------------------------
                isDirty = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then
                    isValid = False
                End If

                ' The two local permission values are recomputed only when dirtiness has flipped
                ' since the last call: a first call with isDirty True stores True and picks
                ' Disabled and EnabledRequired, while a later call still True leaves them
                ' untouched.
                If isDirty <> wasDirty Then
                    wasDirty = isDirty
                    If isDirty Then
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                        finalPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledRequired
                    Else
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                        finalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    End If
                End If

                ' Save is enabled only when the screen is dirty and every required field has a
                ' value. In every other case it stays Disabled.
                If (isDirty = True And isValid = True) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                End If

                '------------------------------------------------------------------------
                '  Main Cancel Button:
                '------------------------------------------------------------------------
                If isDirty = False Then
                    ' A clean screen restores the Cancel button's default caption; once dirty it
                    ' reads Cancel, with the ampersand marking C, matching the Alt+C shortcut in
                    ' KeyDown.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel is always modally enabled, whether the screen is dirty or valid.
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            End With
        End Sub

        ''' <summary>
        ''' All five fields must hold a value; checks stop at the first missing one, so an empty
        ''' location fails before the product is looked at.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If .LocationIDComboBox.SelectedValue Is Nothing Then Return False
                If .ProductIDComboBox.SelectedValue Is Nothing Then Return False
                If .StockQtyTextBox.Value Is Nothing Then Return False
                If .NotesTextBox.Value Is Nothing Then Return False
                If .StockLocationIDComboBox.SelectedValue Is Nothing Then Return False
                Return True
            End With

        End Function

        ''' <summary>
        ''' A missing CurrentStockID means a new record and a present one means an edit, so the two
        ''' flags passed to State are always opposite.
        ''' </summary>
        Protected Function GetState() As State

            ' This function determines the current screen state (New/Edit)
            With _cfg.Fields
                Return New State(Not .CurrentStockID.HasValue, .CurrentStockID.HasValue)
            End With

        End Function

        ''' <summary>
        ''' Recomputes the screen state, then resets and reapplies the Save button's permissions so
        ''' the control shows its new permission type.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Set the current state
                    _currentState = Me.GetState()

                    ' Refresh Control States
                    .MainSaveButton.ControlPermissions.ResetState()

                    ' Apply the control permissions to the screen
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' OkToReset is never changed below, so closing and resetting depend only on whether
            ' the save succeeded.
            Dim OkToClose As Boolean = True
            Dim OkToReset As Boolean = True
            Dim OkForPostSave As Boolean = False

            With _cfg.Fields

                ' The permission guard is repeated here so calls from the keyboard shortcut or
                ' elsewhere cannot save while the button is not Enabled.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub

                ' Pre-Save (mainly for Validation), if the Pre-Save fails, leave immediately
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Do the save of all modified data
                OkToClose = _cfg.DataBinder.Main_Save()

                ' Post-Save is only performed if the save was successful
                If OkToClose Then OkForPostSave = True

                ' Close or Reset the screen (or leave the screen as is)
                If OkToClose And OkToReset Then
                    ' Setting DialogResult to OK is the standard WinForms way to close a form
                    ' shown modally.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    End If
                End If

                ' Fire any Post-Save processing routine if the save was done
                If OkForPostSave Then
                    ' Post-save runs after the dialog result is set but before any reset, so the
                    ' combos still hold the values just saved; its return value does not affect
                    ' closing or resetting.
                    _cfg.BusinessLogic.Main_PostSave()
                End If

                ' Do the reset after all of the Post-Save has been done
                If OkToClose And OkToReset Then
                    ' Resets when reset-on-save is set or the screen is not closing: close on and
                    ' reset off leaves the screen alone, while close off always re-initialises it.
                    If _cfg.IsResetOnSave OrElse Not _cfg.IsCloseOnSave Then
                        ' IsInitialised is cleared before Refresh so the refresh runs as a
                        ' first-time initialisation of the screen.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Cancel closes straight away with a Cancel result, without checking whether the
                ' screen is dirty or asking the user.
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' This method runs post save
        ''' </summary>
        ''' <returns>True if the post-save processing succeeded</returns>
        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields
                Dim procResult As Common.DAL.Framework.ProcResult
                Dim OkForPostSave As Boolean = True

                ' Populate the current stock movement for the selected product and stock location
                procResult = Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, .ProductIDComboBox.SelectedValue, Nothing, .StockLocationIDComboBox.SelectedValue)
                If Not procResult.Success Then
                    OkForPostSave = False
                    ' Only failures not flagged as validation failures are logged, but the user is
                    ' shown the error message in every failure case.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Return the value of the object
                Return OkForPostSave

            End With
        End Function

#End Region

    End Class
End Namespace
