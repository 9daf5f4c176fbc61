' Drives an editor dialog that records a stock return against a purchase order line: it reacts to
' control events, gates the save button on validity, and runs the save sequence. Changing the
' delivery location reloads and shows or hides the return stock location list. Edits to quantity,
' notes or location mark the binder dirty and recompute permissions through
' Main_RefreshControlPermissions, and a location change also rebuilds the State snapshot. Saving
' runs binder pre-save, a custom pre-save hook, the binder save, optional close or refresh, and
' then Main_PostSave. Failures inside handlers set the configuration's abort-and-close flag, and
' each handler's Finally hands the screen to MainForm.ScreenCriticalError whenever that flag is
' set.
Namespace PurchaseOrderLine_StockReturn.Editor

    ''' <summary>
    ''' Holds no screen data of its own. Every read and write goes through the Configuration passed
    ''' to the constructor, which exposes the fields, binder, dialog form and custom-method hooks.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot built by GetState. It is only replaced inside RefreshState, so it can be
        ''' stale until that runs, and it stays Nothing before the first call.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            MyBase.New()
            _cfg = config
        End Sub

        Public Sub MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Opens the rotation-number selector for the current product and line. The
                ' location ID comes from the selected stock location row; the null-conditional
                ' read passes Nothing when no row is selected instead of throwing.
                Dim screenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.Configuration), New QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.SpawnParameters() With {.Main_LocationID = _cfg.Fields.ReturnStockLocationIDComboBox.SelectedDataRow?.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.LOCATIONID), .Main_ProductID = _cfg.Fields.ProductID, .PurchaseOrderLineID = _cfg.Fields.PurchaseOrderLineID})
                ' Any result other than Cancel, OK included, counts as a confirmed selection and
                ' is passed on to the hook.
                If screenResult.Result <> DialogResult.Cancel Then
                    Try
                        ' The custom hook receives the selector's returned fields. Its result is
                        ' kept on the configuration, and only its message, if any, is shown here.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(sender, e, CType(screenResult.Fields, QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.Fields))
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    Catch ex As Exception
                        ' A failing hook is logged and the handler ends. It does not go through
                        ' the abort-and-close path used by the other handlers.
                        MainForm.LogCustomMethodException(ex)
                        Return
                    End Try
                End If
            End With
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F7 and F8 move focus backward and forward through the controls, and F12 and
                    ' F11 only highlight the save and cancel buttons. Alt+S and Alt+C actually
                    ' trigger them.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut respects the same permission as a mouse click, so a
                        ' disabled or hidden save button ignores Alt+S. MainSaveButton_Click also
                        ' checks this again itself.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' Screen data errors carry their own error type, parameter text and user message
                ' into the abort. Any other exception is wrapped as a generic
                ' ErrorTypes.Exception.
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Runs whether or not an exception occurred, so an abort flag set anywhere during
                ' the handler still routes the screen to the critical-error path.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub DeliveryLocationID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The old selection is cleared before the list is rebuilt, so a location from
                    ' the previous delivery location can never remain selected.
                    .ReturnStockLocationIDComboBox.SelectedValue = Nothing
                    If .DeliveryLocationID.HasValue Then
                        .ReturnStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                        ' Fetches the stock locations for the new delivery location and caches the
                        ' result in SCREENDATA. A failed fetch becomes a ScreenDataException,
                        ' which the Catch below turns into an abort and close.
                        SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(Nothing, .DeliveryLocationID)
                        If Not SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM.Success Then
                            Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM)
                        End If
                        ' Events are suppressed while the combo is filled, so loading the list
                        ' does not fire SelectedValueChanged, which would mark the binder dirty
                        ' and refresh state.
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ReturnStockLocationIDComboBox.Initialize(SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        ' Without a delivery location, the return location list is hidden through
                        ' its dependency permission, and its selection stays cleared.
                        .ReturnStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Any keystroke counts as an edit. Permissions are then recomputed, so the
                    ' save button turns on or off as the quantity becomes valid or empty.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Change)
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ReturnQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Change)
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ReturnStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Change)
                    ' Only a location change rebuilds the State, because GetState reads the
                    ' combo's selection but not the quantity or notes.
                    RefreshState()
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            ' Keeps its value between calls on the same instance. The delete permission values are
            ' worked out only when the mode differs from the previous call.
            Static lastMainEditIsModeAdd As Boolean
            Dim mainEditIsModeAdd As Boolean = True
            Dim deletePermission As CloudStreet.WinForms.Security.PermissionType
            Dim deletePermission_ModalPermissionType As CloudStreet.WinForms.Security.PermissionType
            Dim isValid As Boolean = True
            With _cfg.Fields

                If Not Main_IsValid() Then
                    isValid = False
                End If
                If mainEditIsModeAdd <> lastMainEditIsModeAdd Then
                    lastMainEditIsModeAdd = mainEditIsModeAdd
                    If mainEditIsModeAdd Then
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Hidden
                        deletePermission_ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    Else
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Enabled
                        deletePermission_ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    End If
                End If
                ' mainEditIsModeAdd is fixed at True, so this reduces to isValid. For example, a
                ' quantity of 5 with no location selected makes Main_IsValid false, and save is
                ' disabled.
                If If(mainEditIsModeAdd, isValid, False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If
                If Not mainEditIsModeAdd Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' In add mode the cancel button shows a fixed caption with an Alt+C access
                    ' key, matching the shortcut handled in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End With
        End Sub

        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                ' Both the return quantity and a selected return location are required. The notes
                ' field never affects validity.
                If .ReturnQtyTextBox.Value() Is Nothing Then Return False
                If Not .ReturnStockLocationIDComboBox.SelectedValue.HasValue Then Return False
            End With
            Return True
        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                ' The four flags are: no line ID, has line ID, no return location selected, and
                ' StockTypeID failing ExactMatch against 3. RefreshState reads the last two.
                Return New State(Not .PurchaseOrderLineID.HasValue, .PurchaseOrderLineID.HasValue, Not .ReturnStockLocationIDComboBox.SelectedValue.HasValue, Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.StockTypeID, New Integer?(3)))
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Earlier state-driven settings are cleared first. Without this, a button
                    ' disabled by a previous state would stay disabled after the condition went
                    ' away.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ResetState()

                    'Buttons
                    If _currentState.HasNoReturnStockLocationID Then .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    ' Either condition is enough to disable the rotation button. Setting it twice
                    ' does no harm, and Apply below then pushes the combined permission onto the
                    ' control.
                    If _currentState.StockTypeID_NotBonded Then .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True
            Dim doExit As Boolean = True
            Dim isSaveSuccess As Boolean = False
            With _cfg.Fields

                ' Guards keyboard and direct callers as well as clicks, because KeyDown calls this
                ' method with Nothing for both arguments.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                    Return
                End If

                ' Binder pre-save and then the custom pre-save hook can each veto the save. A
                ' vetoing hook's message is shown, and a throwing hook is logged; in every case
                ' nothing is saved.
                If Not _cfg.DataBinder.Main_PreSave() Then
                    Return
                End If
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Return
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
                ' doExit is always True here, so a successful binder save alone decides whether
                ' the close, refresh and post-save steps below run.
                isValid = _cfg.DataBinder.Main_Save()
                If isValid Then
                    isSaveSuccess = True
                End If
                If isValid And doExit Then
                    ' Close-on-save only sets DialogResult. Main_PostSave below still runs before
                    ' this handler returns and the dialog closes.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' The current line ID is copied into the spawn parameters before Refresh,
                        ' so reinitialising the screen uses the line that was just saved.
                        _cfg.SpawnParameters.PurchaseOrderLineID = .PurchaseOrderLineID
                        _cfg.Refresh()
                    End If
                End If
                If isSaveSuccess Then
                    ' Post-save totals run only after a successful binder save. Its Boolean result
                    ' is not used here, because it reports its own failures to the user.
                    _cfg.BusinessLogic.Main_PostSave()
                End If
                If isValid And doExit Then
                    ' Reset-on-save refreshes only after post-save has run, and it does not copy
                    ' the line ID across the way the non-reset branch does.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Setting DialogResult on the dialog form ends it as cancelled, without touching
                ' the binder or its dirty flag.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult
                Dim success As Boolean = True
                ' Three procedures run in turn for the purchase order: line totals, order totals,
                ' then current stock. A failure shows its message, and non-validation failures are
                ' also logged, but the later steps still run.
                result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID, Nothing)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID, Nothing)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, Nothing, .PurchaseOrderID, Nothing)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                ' True only if all three procedures succeeded. A single failure, for example in
                ' the order totals, makes it False even when the other two worked.
                Return success
            End With
        End Function

    End Class

End Namespace
