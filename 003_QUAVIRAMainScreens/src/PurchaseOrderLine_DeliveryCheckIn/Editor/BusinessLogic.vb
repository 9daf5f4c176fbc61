' Runs the delivery check-in editor for a purchase order line. The key and field handlers mark the
' shared data binder dirty and recompute Save permission through Main_IsValid. RefreshState
' applies read-only rules that come from the loaded line. MainSaveButton_Click runs the binder
' pre-save, the custom pre-save step, the binder save and then Main_PostSave's recalculations. All
' state lives in the Configuration given to the constructor, and the handlers that can fail send
' exceptions into SetAbortAndClose, then pass the screen to MainForm.ScreenCriticalError once the
' abort flag is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
    Public Class BusinessLogic

#Region " Common "
        ''' <summary>
        ''' Shared screen context: every method reaches controls, the data binder, the dialog and
        ''' the screen flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, so it is Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Event Handlers "
        ''' <summary>
        ''' F7, F8 and F12 are handled first and return at once. Alt+S and Alt+C run Save or Cancel
        ''' directly, but only while that button is currently Enabled, so the shortcut respects the
        ''' same permission as the button. Any other key falls through with no effect.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    Select Case e.KeyCode
                        Case Keys.F7        'Next Control
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                            Return
                        Case Keys.F8        'Previous Control
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                            Return
                        Case Keys.F12       'Save
                            ' F12 and F11 only call Highlight; they do not run the click handlers
                            ' themselves.
                            _cfg.Fields.MainSaveButton.Highlight()
                            Return
                    End Select

                    If e.Alt And e.KeyCode = (Keys.S) Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Nothing is passed for sender and e; the save handler only forwards
                            ' them to CustomMethods.Main_PreSave, which does not read them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Return
                    ElseIf e.KeyCode = (Keys.F11) Then       'Cancel
                        _cfg.Fields.MainCancelButton.Highlight()
                        Return
                    ElseIf e.Alt And e.KeyCode = (Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With
            Catch exScr As ScreenDataException
                ' Screen-data failures keep their own error type, message and parameter text; any
                ' other exception is reported as FormatException with the exception attached.
                ' Every handler below repeats this pattern.
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                ' Runs after a normal return too, so an abort flag set by either catch block is
                ' raised to MainForm.ScreenCriticalError before the handler exits.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Reloads the stock-location list whenever the delivery location changes. The current
        ''' selection is cleared first, so a stock location from the previous delivery location
        ''' cannot stay selected. With no delivery location the combo becomes read-only and has no
        ''' selected value, which keeps Main_IsValid False.
        ''' </summary>
        Public Sub DeliveryLocationID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .DeliveryStockLocationIDComboBox.SelectedValue = Nothing
                    If .DeliveryLocationID.HasValue Then
                        .DeliveryStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                        ' The query result is cached on SCREENDATA. A failed result is thrown as
                        ' ScreenDataException, so the catch below aborts the screen with that
                        ' result's error details.
                        SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .DeliveryLocationID)
                        If Not SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM)

                        ' Events are suppressed while the list loads, so filling the combo does
                        ' not run its SelectedValueChanged handler, which would mark the binder
                        ' dirty and refresh permissions partway through loading.
                        WFSV.IsSuppressEvents = True                                    ' Suppress Events
                        .DeliveryStockLocationIDComboBox.Initialize(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                        WFSV.IsSuppressEvents = False                                   ' Enable Events
                    Else
                        .DeliveryStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Each edit handler here does two things in order. It flags the binder dirty so the change
        ''' is saved, then recomputes Save permission, so Save becomes Enabled as soon as the last
        ''' required input is filled in. Rotation number and notes take the same path even though
        ''' Main_IsValid does not check them.
        ''' </summary>
        Public Sub DeliveryQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub DeliveryRotationNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub FaultyQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub NonDeliveryQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub RejectQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' A cleared selection makes Main_IsValid return False, so this refresh disables Save until
        ''' a stock location is chosen again.
        ''' </summary>
        Public Sub DeliveryStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#Region " Control Permissions "
        ''' <summary>
        ''' Recomputes Save and Cancel after every edit. isEditing is fixed at True, so Save's modal
        ''' permission follows Main_IsValid alone, and Cancel is always Enabled with the &amp;Cancel
        ''' caption. The Static wasEditing keeps its value between calls on the same instance.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Static wasEditing As Boolean
            Dim SaveEnabledPermission As PermissionType
            Dim CancelEnabledPermission As PermissionType
            With _cfg.Fields
                'refresh toggles
                Dim isEditing As Boolean = True
                Dim isValid As Boolean = True
                If Not Me.Main_IsValid Then isValid = False

                If isEditing <> wasEditing Then
                    wasEditing = isEditing
                    If isEditing Then
                        SaveEnabledPermission = PermissionType.ReadOnly
                        CancelEnabledPermission = PermissionType.Editable
                    Else
                        SaveEnabledPermission = PermissionType.Enabled
                        CancelEnabledPermission = PermissionType.Enabled
                    End If
                End If

                ' Save is Enabled only while all inputs pass Main_IsValid; otherwise it is
                ' Disabled, and MainSaveButton_Click returns early in that state.
                If isEditing AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If Not isEditing Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand makes C the caption's mnemonic, matching the Alt+C shortcut
                    ' handled in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub
        ''' <summary>
        ''' Decides whether saving is allowed. All four quantity boxes must hold a value and a stock
        ''' location must be selected; rotation number and notes are optional. Example: delivery 10,
        ''' faulty 0, non-delivery 0 and reject empty returns False at the reject check, so Save
        ''' stays Disabled. Only presence is checked, not the amounts.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .DeliveryQtyTextBox.Value Is Nothing Then Return False
                If .FaultyQtyTextBox.Value Is Nothing Then Return False
                If .NonDeliveryQtyTextBox.Value Is Nothing Then Return False
                If .RejectQtyTextBox.Value Is Nothing Then Return False
                If Not .DeliveryStockLocationIDComboBox.SelectedValue.HasValue Then Return False
                Return True
            End With
        End Function
#End Region

#Region " State "
        ''' <summary>
        ''' Builds the flags RefreshState applies. The first two are opposites and depend only on
        ''' whether PurchaseOrderLineID has a value. The third, read as StockTypeID_NotBonded, is
        ''' True unless StockTypeID exactly matches 3.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    Not .PurchaseOrderLineID.HasValue,
                    .PurchaseOrderLineID.HasValue,
                    Not GeneralHelpers.ExactMatch(.StockTypeID, 3))
            End With
        End Function
        ''' <summary>
        ''' Needs Fields already loaded, since GetState reads PurchaseOrderLineID and StockTypeID.
        ''' State permissions are reset, then set, then applied, in that order. Resetting first
        ''' stops a read-only left by an earlier state from remaining after the stock type changes,
        ''' and applying last pushes the combined result onto the controls.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    'reset
                    .MainSaveButton.ControlPermissions.ResetState()
                    .DeliveryRotationNoTextBox.ControlPermissions.ResetState()

                    'Set
                    If _currentState.StockTypeID_NotBonded Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    'apply
                    .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch exScr As ScreenDataException
                _cfg.SetAbortAndClose(exScr.ErrorType, exScr.Message, Nothing, exScr.ParameterText, exScr.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.FormatException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#Region " Save "
        ''' <summary>
        ''' Each stage can stop the save. The button must be Enabled, which also gates the Alt+S
        ''' path, and the data binder's pre-save must pass. The custom pre-save must then succeed: a
        ''' failing result is shown to the user if it carries a message, and a thrown exception is
        ''' logged. Only after all three does Main_Save run.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim success As Boolean = True
            ' Assigned stays True throughout, so the close and reset branches depend on success
            ' alone.
            Dim Assigned As Boolean = True
            ' This local hides the RefreshState method inside this handler; it only controls
            ' whether Main_PostSave runs.
            Dim RefreshState As Boolean = False
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return
                If Not _cfg.DataBinder.Main_PreSave Then Return

                'Custom Methods
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        Return
                    End If
                Catch exMethod As Exception
                    MainForm.LogCustomMethodException(exMethod)
                    Return
                End Try

                success = _cfg.DataBinder.Main_Save()
                If success Then RefreshState = True

                'Close on Save
                If success And Assigned Then
                    ' A successful save leads to one of three outcomes: close with OK, reload the
                    ' screen, or reset further down when IsResetOnSave is set. Reloading copies
                    ' PurchaseOrderLineID into the spawn parameters, so the refreshed screen
                    ' reopens the line just saved.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.PurchaseOrderLineID = .PurchaseOrderLineID
                        _cfg.Refresh()
                    End If
                End If

                'Post Save
                If RefreshState Then _cfg.BusinessLogic.Main_PostSave()

                'Reset on Save
                If success And Assigned Then
                    ' Main_PostSave has already run by this point, even when DialogResult was set
                    ' to OK above, because setting DialogResult does not leave this method. Its
                    ' Boolean result is not checked, so a failed recalculation still lets the
                    ' reset go ahead.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Setting DialogResult to Cancel ends the dialog without saving or checking the dirty
        ''' flag; Alt+C in KeyDown reaches this too.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub
#End Region

#Region " Post Save "
        ''' <summary>
        ''' Recalculates after a successful save: purchase order line totals, then purchase order
        ''' totals, then current stock for the product. Every step runs even if an earlier one
        ''' failed. Each failure shows its user message, is logged only when it is not a validation
        ''' error, and makes the result False. Example: if only the order totals fail, the stock
        ''' step still runs and the result is False.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult
                Dim success As Boolean = True

                result = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID, Nothing)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If

                result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID, Nothing)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If

                ' Only the product is passed; the other arguments are Nothing and the final flag
                ' is False.
                result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, .ProductID, Nothing, Nothing, False)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If

                Return success
            End With
        End Function
#End Region

    End Class
End Namespace
