' Handles the events of an editor screen that adds a stock record, reaching all fields, the
' DataBinder and the dialog through the Configuration held in _cfg. Each input change marks the
' DataBinder dirty and calls Main_RefreshControlPermissions, which uses Main_IsValid to decide
' whether save is enabled and how the cancel button is captioned. Choosing a location rebuilds the
' stock-location list that depends on it. Saving runs the DataBinder's Main_PreSave and Main_Save,
' then Main_PostSave, and closes or reinitialises the screen according to the configuration flags.
' Handlers with a Try block turn errors into SetAbortAndClose and report through
' MainForm.ScreenCriticalError once the abort flag is set.
Imports QUAVIRA.Main.Screens.Client_WithAdd
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BrokingStock_Add.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Every method works through this configuration, so apart from the current state and the
        ''' static dirty flag the class keeps no screen data of its own.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Private _currentState As State

        ''' <summary>
        ''' Set only by RefreshState, so it holds its default until RefreshState has run at least
        ''' once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        Public Sub KeyDown(e As KeyEventArgs)
            ' Compared with e.Alt so that the S and C shortcuts fire only while Alt is held;
            ' typing a plain S or C falls through every branch untouched.
            Const altKey = True

            Try
                With _cfg
                    ' F7 and F8 both move focus away from the active control and differ only in
                    ' the direction flag passed: False for F7, True for F8.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' saving by chaning mode so just high light button 
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt = altKey And e.KeyCode = Keys.S Then
                        ' The shortcut acts only while the save button is editable, so Alt+S
                        ' cannot save when Main_RefreshControlPermissions has disabled it;
                        ' selecting the button first takes focus from the control being edited
                        ' before the click logic runs.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        ' Like F12, F11 only highlights its button and triggers nothing.
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt = altKey And e.KeyCode = Keys.C Then
                        ' Same permission gate as Alt+S; the cancel click then sets the dialog
                        ' result to Cancel.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch cie As ScreenDataException
                ' Screen data errors carry their own error type, parameter text and user message,
                ' which are passed on unchanged.
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded under the fixed code 19, with the exception
                ' object itself in place of a message.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                ' Runs on every path, so a screen already marked for abort by any earlier failure
                ' is reported here as well, not only one raised in this call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The selector opens with Main_IsActive true only when there is no CurrentStockID,
                ' and with no client preselected.
                Dim s As ScreenResult = MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client_WithAdd.Selector.Configuration), New QUAVIRA.Main.Screens.Client_WithAdd.Selector.SpawnParameters With {.Main_IsActive = Not _cfg.Fields.CurrentStockID.HasValue, .ClientID = Nothing})
                Select Case s.Result
                    Case DialogResult.Cancel 'do nothing
                    Case Else
                        ' The previous ID is kept so that the change handling below runs only for
                        ' a real change.
                        Dim previousValueClientID As Integer? = .ClientID
                        ' The flag is set around both assignments and cleared afterwards; the
                        ' follow-up change handling is then done explicitly below.
                        WFSV.IsSuppressEvents = True
                        .ClientID = CType(s.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientID
                        .ClientIDSelector.Value = CType(s.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientName
                        WFSV.IsSuppressEvents = False
                        ' Comparing two nullable integers with <> yields Nothing when either side
                        ' is Nothing, and If treats that as False, so the two extra clauses catch
                        ' a client being set or cleared. For example, 5 to 7 fires on the first
                        ' clause, Nothing to 7 on the second, and Nothing to Nothing or 7 to 7 on
                        ' none.
                        If previousValueClientID <> .ClientID OrElse (Not previousValueClientID.HasValue AndAlso .ClientID.HasValue) OrElse (previousValueClientID.HasValue AndAlso Not .ClientID.HasValue) Then
                            _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                        End If
                End Select
            End With
        End Sub
        ''' <summary>
        ''' Also called directly by the selector button after it has assigned the client with the
        ''' event flag set.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Controls that affect this
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.OnChange)
                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' A location change invalidates the chosen stock location, so that selection is cleared
        ''' first; then the list is rebuilt for the new location, or the combo is locked when no
        ''' location is chosen.
        ''' </summary>
        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Targets
                    .StockLocationIDComboBox.SelectedValue = Nothing

                    If .LocationIDComboBox.SelectedValue IsNot Nothing Then
                        .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable

                        ' The fetch result is kept in SCREENDATA.StockLocationIDComboBox_CACHEITEM
                        ' and must succeed; a failed fetch is thrown as a ScreenDataException,
                        ' which the Catch below turns into an abort.
                        SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
                        If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        ' The combo is filled from the fetched rows using the StockLocation
                        ' STOCKLOCATIONID and STOCKLOCATIONNAME fields, with the same event flag
                        ' set around it.
                        .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a location there is nothing to choose from, so the combo becomes
                        ' read-only, and with its value cleared above, Main_IsValid fails until a
                        ' location is picked.
                        .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'Controls that affect this
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.OnChange)
                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Product, quantity and stock location changes have no dependent controls, so this handler
        ''' and the next two only mark the screen dirty and recompute button permissions.
        ''' </summary>
        Public Sub ProductIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Controls that affect this
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.OnChange)
                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub StockQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Controls that affect this
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.OnChange)
                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub StockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Controls that affect this
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.OnChange)
                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sets up the permissions of the save and cancel buttons from the state of the screen.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                'See if the screen state has changed since the last time we did this
                Static previousIsDirty As Boolean
                ' The Static local previousIsDirty above keeps its value between calls for each
                ' instance, starting False, so the current dirty flag is compared with the one
                ' seen on the previous call.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                Dim isMainDataValid As Boolean = True

                ' Validity is rechecked on every call, whether or not dirtiness has changed.
                If Not Main_IsValid() Then
                    isMainDataValid = False
                End If

                Dim currentStatePermissions As PermissionType
                Dim invalidStatePermissions As PermissionType

                If isDirty = previousIsDirty Then
                    'No change so dont bother updating state for grids
                Else
                    ' Only a change of dirtiness updates the remembered value.
                    previousIsDirty = isDirty

                    If isDirty Then
                        currentStatePermissions = PermissionType.ReadOnly
                        invalidStatePermissions = PermissionType.Disabled
                    Else
                        currentStatePermissions = PermissionType.Editable
                        invalidStatePermissions = PermissionType.Editable
                    End If
                End If

                ' Save is enabled only when something has changed and every required input is
                ' filled; a dirty screen with no quantity, for example, keeps the button disabled.
                If isDirty AndAlso isMainDataValid Then
                    'CurrentPermissions (Cant be invalid state)
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' While the screen is dirty the caption becomes &Cancel, whose ampersand makes C
                ' its Alt mnemonic; otherwise the default caption is restored. Either way the
                ' button stays editable, so the user can always leave.
                If Not isDirty Then
                    'Current Permissions (cant be invaid state)
                    .MainCancelButton.ResetCaption()
                Else
                    'Current Permissions (cant be invaid state)
                    .MainCancelButton.Caption = "&Cancel"
                End If
                'Current Permissions (cant be invaid state)
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            End With
        End Sub
        ''' <summary>
        ''' Checks the five required inputs in order and returns False at the first one missing;
        ''' each Not x IsNot Nothing test is equivalent to x Is Nothing. A stock location can only
        ''' be selected once a location has been chosen.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not .ClientID IsNot Nothing Then
                    Return False
                ElseIf Not .LocationIDComboBox.SelectedValue IsNot Nothing Then
                    Return False
                ElseIf Not .ProductIDComboBox.SelectedValue IsNot Nothing Then
                    Return False
                ElseIf .StockQtyTextBox.Value Is Nothing Then
                    Return False
                ElseIf Not .StockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    Return False
                Else
                    Return True
                End If
            End With
        End Function
        Protected Function GetState() As State
            With _cfg.Fields
                ' The two flags passed are always opposite: the first is True and the second False
                ' exactly when there is no CurrentStockID.
                Return New State(Not .CurrentStockID.HasValue, .CurrentStockID.HasValue)
            End With
        End Function
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The state is recomputed from CurrentStockID, then the save button's
                    ' permissions are reset and reapplied to reflect it.
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch cie As ScreenDataException
                _cfg.SetAbortAndClose(cie.ErrorType, cie.Message, Nothing, cie.ParameterText, cie.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim saveOK As Boolean = True
            Dim saveOKcontinue As Boolean = True
            Dim isDirty As Boolean = False

            With _cfg.Fields

                ' The click path is guarded here too, because the method is reached both by a real
                ' click and through Alt+S; a save button that is not editable does nothing.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then Exit Sub
                'screen is in bad state, just refresh
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Main_Save runs only after Main_PreSave has returned True.
                saveOK = _cfg.DataBinder.Main_Save()

                ' isDirty is set only by a successful Main_Save, so it means a save happened and
                ' Main_PostSave must follow.
                If saveOK Then
                    isDirty = True
                End If

                If saveOK And saveOKcontinue Then
                    ' With IsCloseOnSave the dialog result is set to OK, yet the method carries on
                    ' and still runs Main_PostSave. Otherwise, unless IsResetOnSave is set, the
                    ' screen is reinitialised and refreshed before Main_PostSave runs.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If

                ' Main_PostSave reads the product and stock location combos, so its position
                ' matters: with IsResetOnSave the refresh below comes only after it has read the
                ' saved values.
                If isDirty Then _cfg.BusinessLogic.Main_PostSave()

                If saveOK And saveOKcontinue Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Setting the dialog result ends the dialog with Cancel; there is no dirty check
                ' or confirmation here.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub
        ''' <summary>
        ''' Runs Movement_PopulateCurrentStock for the saved product and stock location, passing
        ''' Nothing for the other arguments. On failure it logs the result only when it is not a
        ''' validation failure, always shows the user message, and returns False; on success it
        ''' returns True.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields
                Dim procResult As ProcResult
                Dim result = True
                procResult = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, .ProductIDComboBox.SelectedValue, Nothing, .StockLocationIDComboBox.SelectedValue)
                If Not procResult.Success Then
                    result = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                Else
                    'Everything in line for these procs
                End If
                Return result
            End With
        End Function
    End Class
End Namespace
