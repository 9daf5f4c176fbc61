' Runs a dispatch editor dialog for a sales order line. It maps key presses to focus, save and
' cancel actions, and it reloads the stock location list when the dispatch location changes. Edits
' mark the data dirty and recheck which buttons are enabled. Saving goes through the
' configuration's data binder, then a chain of recalculation procedures, and then closes, reloads
' or resets the screen. Every member works through the one Configuration given to the constructor,
' and each guarded handler records errors on it before the Finally block raises the screen's
' critical-error path.
Imports QUAVIRA.Common
Imports CloudStreet
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers.UserInteraction
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace SalesOrderLine_Dispatch.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Set once by the constructor, this is the only route to the fields, data binder, dialog
        ''' form, custom methods and refresh settings.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Written only by RefreshState, so CurrentState reflects the last RefreshState call and
        ''' not later field changes.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' F12 and F11 only highlight the save and cancel buttons. Alt+S and Alt+C also select the
        ''' button and run its click handler, but only when that button has Complete permission at
        ''' that moment.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        'Move to the next control:
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        'Shift focus backwards (i.e. to the previous control) :
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Complete Then
                            .Fields.MainSaveButton.Select()
                            ' The sender and event args are Nothing and the save handler does not
                            ' read them; it rechecks the save permission itself before doing
                            ' anything.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Complete Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As ScreenDataException
                ' The data layer's error type, parameter text and user message are passed on
                ' unchanged, so the user sees its explanation rather than a generic error.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                ' This runs whether or not an exception was caught, so a set abort flag always
                ' leads to the critical error screen before the handler returns.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The stock location selection is cleared on every change. The combo is then reloaded with
        ''' the new location's stock locations and opened for editing, or locked with NoAccess when
        ''' no dispatch location is set.
        ''' </summary>
        Public Sub DispatchLocationID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields

                    .DefaultDispatchStockLocationIDComboBox.SelectedValue = Nothing
                    If .DispatchLocationID IsNot Nothing Then

                        .DefaultDispatchStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Complete

                        ' The loaded list is kept on SCREENDATA. A failed load throws, so the
                        ' catch aborts and closes the screen instead of showing an empty or old
                        ' list.
                        SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(.DispatchLocationID)
                        If Not SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM)
                        ' IsSuppressEvents is raised only while the combo is filled, so event
                        ' handling tied to that flag is held off during the load.
                        WFSV.IsSuppressEvents = True
                        .DefaultDispatchStockLocationIDComboBox.Initialize(SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                        WFSV.IsSuppressEvents = False

                    Else
                        .DefaultDispatchStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Every quantity edit marks the binder dirty and then recomputes button permissions, so
        ''' Save follows the field's presence as the user types.
        ''' </summary>
        Public Sub DispatchQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Unknown)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Notes do not affect validity; this edit only marks the data dirty and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Unknown)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Clearing the selection in DispatchLocationID_TextChanged also passes through here while
        ''' events are not suppressed, which makes Save ReadOnly until a stock location is chosen.
        ''' </summary>
        Public Sub DefaultDispatchStockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Unknown)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Starts False and is compared with the local isValid in Main_RefreshControlPermissions,
        ''' which updates it when the two differ.
        ''' </summary>
        Private _IsValid As Boolean
        ''' <summary>
        ''' Save gets Complete only when Main_IsValid passes, otherwise ReadOnly, and Cancel is
        ''' always Complete; neither parameter is read. For example, with a quantity of 5 but no
        ''' stock location, Main_IsValid returns False and Save drops to ReadOnly.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isValid As Boolean = True
                Dim isValidVal As Boolean = True

                Dim validNewPermission As PermissionType
                Dim validExistingPermission As PermissionType
                If Not Me.Main_IsValid Then isValidVal = False

                If isValid <> _IsValid Then
                    _IsValid = isValid
                    If isValid Then
                        validNewPermission = PermissionType.NoAccess : validExistingPermission = PermissionType.ReadOnly
                    Else
                        validNewPermission = PermissionType.Complete : validExistingPermission = PermissionType.Complete
                    End If
                End If

                If isValid AndAlso isValidVal Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Complete
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                ' When isValid is False the caption goes back to its default; otherwise it becomes
                ' "&Cancel", where the ampersand makes C the access key.
                If Not isValid Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Complete

            End With
        End Sub

        ''' <summary>
        ''' Only presence is checked: a Nothing quantity or a Nothing stock location selection
        ''' fails, and no range or value test is made.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .DispatchQtyTextBox.Value Is Nothing Then Return False
                If .DefaultDispatchStockLocationIDComboBox.SelectedValue Is Nothing Then Return False

                Return True

            End With
        End Function

        ''' <summary>
        ''' The first argument is True when SalesOrderLineID has no value and the second when it has
        ''' one, so exactly one of them is True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                Return New State( _
                                    (Not .SalesOrderLineID.HasValue) _
                                    , (.SalesOrderLineID.HasValue) _
                                    )
            End With
        End Function


        ''' <summary>
        ''' The state is captured first, and then the save button's permissions are reset and
        ''' reapplied.
        ''' </summary>
        Public Sub RefreshState()
            Try

                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.GeneralError, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub


        ''' <summary>
        ''' Nothing happens unless Save has Complete permission and Main_PreSave returns True. A
        ''' failed Main_Save skips closing, refreshing and post-save work.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim valid As Boolean = True
            Dim close As Boolean = True
            Dim requeryDependants As Boolean = False

            With _cfg.Fields
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Complete Then Exit Sub
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub


                valid = _cfg.DataBinder.Main_Save()
                If valid Then requeryDependants = True

                If valid And close Then
                    ' When closing on save, the dialog ends with OK. When neither closing nor
                    ' resetting, the screen is marked uninitialised and reloaded on the same line.
                    ' The reset case is handled after post-save.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Copying the ID into the spawn parameters makes the refresh reload the
                        ' line just saved.
                        _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
                        _cfg.Refresh()
                    End If
                End If

                ' Post-save runs before the reset refresh below reinitialises the screen, so the
                ' recalculations read the saved order and client IDs. It still runs when the
                ' dialog has already been given OK.
                If requeryDependants Then _cfg.BusinessLogic.Main_PostSave()

                ' A reset refresh leaves the spawn parameters as they are, unlike the reload
                ' branch above.
                If valid And close AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Setting DialogResult ends the dialog with Cancel without saving and without
                ' checking the dirty flag.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' A failing step does not stop the later ones. Each failure sets the result False, is
        ''' logged unless it is a validation failure, and shows its own message, so several failures
        ''' show several message boxes.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields

                Dim result As Boolean = True

                Dim procRes As DAL.Framework.ProcResult
                ' This call passes SalesOrderID as its second argument and leaves the first empty.
                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(, .SalesOrderID)
                If Not procRes.Success Then
                    result = False
                    ' Validation failures are shown but not logged; all other failures are both
                    ' logged and shown.
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(, .SalesOrderID)
                If Not procRes.Success Then
                    result = False
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
                If Not procRes.Success Then
                    result = False
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
                If Not procRes.Success Then
                    result = False
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateSalesOrderStock.Execute(.SalesOrderID)
                If Not procRes.Success Then
                    result = False
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                ' The client balance is keyed by ClientID, unlike the order-based steps above.
                procRes = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                If Not procRes.Success Then
                    result = False
                    If procRes.IsNotValidation Then MainForm.LogScreenProcResultError(procRes)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procRes.UserErrorMessage())
                End If

                ' The custom method's result is checked through Success, and it is shown only when
                ' HasMessage is set.
                Dim customMethodResult As ICustomMethodResult = _cfg.CustomMethods.PurchaseOrder_DutyOnly(Nothing, Nothing)
                If Not customMethodResult.Success Then
                    result = False
                    If customMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(customMethodResult.UserMessage)
                End If

                ' Returns True only when every step above succeeded; MainSaveButton_Click ignores
                ' it.
                Return result

            End With
        End Function

    End Class

End Namespace
