Imports CloudStreet.WinForms.Helpers

Namespace DeliveryOrderLine.Editor

    ''' <summary>
    ''' Event and state logic for the delivery order line editor. Every member reaches the screen
    ''' through _cfg. Field locks come from the order's state in RefreshState, while the save,
    ''' cancel and delete buttons also depend on dirty and valid data in
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Configuration of the current screen
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The current State of the screen
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' The current State of the screen
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Constructor for the BusinessLogic class
        ''' </summary>
        ''' <param name="config">The current Configuration object</param>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' User KeyCode interception
        ''' </summary>
        ''' <param name="e">KeyEventArgs object containing KeyCode etc.</param>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            ' Key handling uses the same guarded pattern as the change handlers. A
            ' ScreenDataException keeps its error type and user text, any other exception is
            ' recorded as error type 19, and the finally step checks the abort flag, so an abort
            ' set by any earlier call also opens the critical error screen.
            Try

                With _cfg
                    'Note : I Do Not Reference With _cfg.Fields. As this ties up resources.
                    'Intercept Specific Key Strokes.
                    'Try To Put Generic (Non Moddifiable) UI Key Bindings Here.
                    If e.KeyCode = Keys.F7 Then 'Next Field
                        'Select Next Control
                        Call .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then 'Prev Field
                        'Select Prev Control
                        Call .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then 'Save
                        'Call the Save button Highlight method
                        Call .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        'Call the Save button
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullControl Then
                            ' Alt+S saves only when the save button has full control;
                            ' MainSaveButton_Click then tests the same condition again.
                            Call .Fields.MainSaveButton.Select()
                            Call .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then 'Quit / Cancel
                        'Call the Cancel button Highlight method
                        Call .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'Call the Cancel button
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullControl Then
                            ' CancelButton_Click has no permission test of its own, so for Alt+C
                            ' this check is the only gate on closing by keyboard.
                            Call .Fields.MainCancelButton.Select()
                            Call .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Select the Related Purchase Order ID
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub RelatedPurchaseOrderIDSelectorButton_Click(sender As Object, e As System.EventArgs)
            ' The selector opens with no purchase order preselected. A cancelled dialog leaves
            ' both the ID and its display text untouched.
            With _cfg.Fields
                'Setup the Selector form
                Dim oResult = MainForm.OpenDialog(GetType(Screens.PurchaseOrder.Selector.Configuration),
                    New Screens.PurchaseOrder.Selector.SpawnParameters With {.PurchaseOrderID = Nothing}
                    )
                'Get the selected value
                If oResult.Result <> DialogResult.Cancel Then

                    ' The old ID is kept for the change test below. RelatedPurchaseOrderID is a
                    ' nullable value, so <> gives Nothing when either side is Nothing, and If
                    ' treats that as False. The two extra clauses catch a change from Nothing to
                    ' an ID (e.g. Nothing to 42) and from an ID back to Nothing. Nothing to
                    ' Nothing counts as unchanged.
                    Dim originalValue = .RelatedPurchaseOrderID

                    'Make sure the value has changed to prevent double data entry
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                    ' Events are suppressed while the ID and its display text are written. The
                    ' change handler then runs only through the explicit call below, and only when
                    ' the ID differs.
                    .RelatedPurchaseOrderID = CType(oResult.Fields, Screens.PurchaseOrder.Selector.Fields).PurchaseOrderID
                    .RelatedPurchaseOrderIDSelector.Value = CType(oResult.Fields, Screens.PurchaseOrder.Selector.Fields).PurchaseOrderNoText
                    ' IsSuppressEvents is a shared setting, not one per screen, so it is switched
                    ' off again before any handler is called.
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                    'You can only select a new RelatedPurchaseOrderID
                    If originalValue <> .RelatedPurchaseOrderID OrElse
                        (originalValue Is Nothing AndAlso .RelatedPurchaseOrderID IsNot Nothing) OrElse
                        (originalValue IsNot Nothing AndAlso .RelatedPurchaseOrderID Is Nothing) Then

                        'Call the TextChanged method for the clicked button. This will make sure the screen is marked as dirty.
                        _cfg.BusinessLogic.RelatedPurchaseOrderIDSelector_TextChanged(sender, e)
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Set default field values here
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub PurchaseOrderID_TextChanged(sender As Object, e As System.EventArgs)
            ' Fills the line's order-dependent fields from the chosen purchase order, fetching
            ' each value with its own Get call. With no PurchaseOrderID, every flag falls back to
            ' False and every other value to Nothing, so nothing from a previously chosen order
            ' remains. This handler does not set IsDirty or refresh the control permissions
            ' itself.
            Try
                ' GetState reads IsConfirmed, IsCancelled and IsPending, so the field locks follow
                ' these new values only once RefreshState runs again.
                With _cfg.Fields
                    'Get the  IsCancelled value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .IsCancelled = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISCANCELLED, True) Else .IsCancelled = False

                    'Get the  IsConfirmed value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .IsConfirmed = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED, True) Else .IsConfirmed = False

                    'Get the  IsPending value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .IsPending = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISPENDING, True) Else .IsPending = False

                    'Get the  CurrencyCode value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .CurrencyCodeTextBox.Value = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.CURRENCYCODE, True) Else .CurrencyCodeTextBox.Value = Nothing

                    'Get the  RelatedPurchaseOrderID value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .RelatedPurchaseOrderID = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERID, True) Else .RelatedPurchaseOrderID = Nothing

                    'Refresh the RelatedPurchaseOrderID selected value
                    Call _cfg.DataBinder.RelatedPurchaseOrderIDSelector_SetDisplayValue()

                    'Get the  ScheduledDeliveryDate value for the selected PurchaseOrderID
                    If .PurchaseOrderID.HasValue Then .ScheduledDeliveryDateDatePicker.Value = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Date?)(Common.DAL.Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATE, True) Else .ScheduledDeliveryDateDatePicker.Value = Nothing

                End With

            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Changes to ApproxWeightTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub ApproxWeightTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' IsDirty is set before the permission refresh because
                    ' Main_RefreshControlPermissions reads it to decide whether Save can be
                    ' enabled. The other field handlers below follow the same order.
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to the CollectionDateDatePicker value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub CollectionDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to CollectionLocationTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub CollectionLocationTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to DeliveryLocationTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub DeliveryLocationTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to DeliveryServiceLevelIDComboBox selection
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub DeliveryServiceLevelIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to LinePriceTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub LinePriceTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to NoOfCasesTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub NoOfCasesTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to NoOfPalletsTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub NoOfPalletsTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to NoteTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub NoteTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to RedsExcVATTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub RedsExcVATTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to ReleaseCodeTextBox value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub ReleaseCodeTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to RelatedPurchaseOrderIDSelector Value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub RelatedPurchaseOrderIDSelector_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    'Control Permission Handler
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                    'Check for CustomMethod errors
                    _cfg.CustomMethodResult = _cfg.CustomMethods.RelatedPurchaseOrderIDSelector_TextChanged(sender, e)
                    ' A ScreenDataException result is thrown before the message test, so
                    ' HasMessage is reached only for other results. The catch below turns the
                    ' thrown result into an abort, and the finally then opens the critical error
                    ' screen.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then Call MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Changes to ScheduledDeliveryDateDatePicker value
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub ScheduledDeliveryDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Validation)
                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control Permissions for this screen. 
        ''' Note: This sub should Not rely on UI Logic.
        ''' </summary>
        ''' <param name="userInteractionType">The type of interaction the User has made with the UI (Validation, Load, Save...)</param>
        ''' <param name="gridName">If occuring on save of grid the name of the grid</param>
        Public Sub Main_RefreshControlPermissions(
            userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType,
            Optional gridName As String = Nothing
        )

            ' Sets only the modal layer of the button permissions; the field locks live in
            ' StatePermissionType, which RefreshState sets. Save reaches full control only when
            ' the data is both dirty and valid, so a clean screen with a valid price still gets
            ' Edit. Delete stays at Edit while DeliveryOrderLineID is Nothing, since an unsaved
            ' line has nothing to delete.
            With _cfg.Fields

                'First Setup the General State
                Dim newStateIsDirtyState = _cfg.DataBinder.IsDirty

                'Set valid from Validation
                'Assume the screen is Valid until proven otherwise.
                Dim isDataValid As Boolean = True
                'Set The Save Button State if the Form is Valid
                If Not Main_IsValid() Then isDataValid = False

                'Get the Save Button State From Validation
                Static sPrevSaveButtonState As Boolean

                'Change IsDirty check to Edited data.
                Dim newSaveButtonState As CloudStreet.WinForms.Security.PermissionType
                Dim newCancelButtonState As CloudStreet.WinForms.Security.PermissionType
                'We Can Perhaps move the EditMode into the current IsDirty State either in the Grid or The Save routine 
                'This Prevents some redundant Save Attempts when no values have changed.
                If sPrevSaveButtonState <> newStateIsDirtyState Then
                    sPrevSaveButtonState = newStateIsDirtyState
                    If newStateIsDirtyState Then
                        'Enable The Save Button If the Screen Data is Valid
                        newSaveButtonState = CloudStreet.WinForms.Security.PermissionType.View
                        newCancelButtonState = CloudStreet.WinForms.Security.PermissionType.Edit
                    Else
                        newSaveButtonState = CloudStreet.WinForms.Security.PermissionType.FullControl
                        newCancelButtonState = CloudStreet.WinForms.Security.PermissionType.FullControl
                    End If

                End If

                'Set The sMain Save Button State
                'Note !!! : The IsValid Function Can Cause Unnecessary Performance Issues.

                If newStateIsDirtyState = True AndAlso isDataValid Then
                    'Enable The Save Button.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.FullControl
                Else
                    'Disable the Save Button.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                End If

                ' The & in the caption marks C as the access key, matching the Alt+C shortcut in
                ' KeyDown. Only the caption follows IsDirty; the permission below is the same in
                ' both cases.
                If newStateIsDirtyState = False Then
                    'Reset The Cancel Button To Default
                    .MainCancelButton.ResetCaption()
                Else
                    'Set The Cancel Button To Default
                    .MainCancelButton.Caption = "&Cancel"
                End If

                'Always enable the cancel button
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.FullControl

                'Delete Button
                'If The Screen is In Add Mode then Disable Delete Button
                If .DeliveryOrderLineID Is Nothing Then 'Add Mode
                    'Disable The Delete Button
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                Else
                    'Enable the Delete Button
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.FullControl
                End If

            End With
        End Sub

        ''' <summary>
        ''' Handles the Control Validation for this screen. This sub should Not Change Control Permissions As They Are Persisted In The Screen Cache
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            ' Only a missing LinePriceTextBox value fails validation; every other field may be
            ' left empty. This runs on every permission refresh, whether the screen is dirty or
            ' not.
            With _cfg.Fields

                If .LinePriceTextBox.Value Is Nothing Then Return False

            End With
            Return True
        End Function

        ''' <summary>
        ''' Returns the current State
        ''' </summary>
        Protected Function GetState() As State
            ' The first two arguments are always opposite: Nothing in DeliveryOrderLineID means a
            ' new line, and anything else means an existing one. The third argument is True when
            ' IsConfirmed is exactly True; otherwise it takes IsCancelled, so IsConfirmed False
            ' with IsCancelled True also gives True. IsPending counts only when exactly True, so
            ' Nothing reads as not pending.
            With _cfg.Fields
                Return New State(
                        .DeliveryOrderLineID Is Nothing,
                        .DeliveryOrderLineID IsNot Nothing,
                        If(Not Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmed, True), .IsCancelled, True),
                        Common.Helpers.GeneralHelpers.ExactMatch(.IsPending, True)
)
            End With
        End Function

        ''' <summary>
        ''' Refresh the state
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    ' The state is rebuilt from the fields on each call. Every lock is reset
                    ' before new ones are set, so a lock from an earlier state does not linger,
                    ' e.g. once an order is no longer pending.
                    _currentState = GetState()
                    'Reset the state control permissions to their default
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .ApproxWeightTextBox.ControlPermissions.ResetState()
                    .CollectionDateDatePicker.ControlPermissions.ResetState()
                    .CollectionLocationTextBox.ControlPermissions.ResetState()
                    .DeliveryLocationTextBox.ControlPermissions.ResetState()
                    .DeliveryServiceLevelIDComboBox.ControlPermissions.ResetState()
                    .LinePriceTextBox.ControlPermissions.ResetState()
                    .NoOfCasesTextBox.ControlPermissions.ResetState()
                    .NoOfPalletsTextBox.ControlPermissions.ResetState()
                    .NoteTextBox.ControlPermissions.ResetState()
                    .RedsExcVATTextBox.ControlPermissions.ResetState()
                    .ReleaseCodeTextBox.ControlPermissions.ResetState()
                    .RelatedPurchaseOrderIDSelector.ControlPermissions.ResetState()
                    .RelatedPurchaseOrderIDSelector_Button.ControlPermissions.ResetState()
                    .ScheduledDeliveryDateDatePicker.ControlPermissions.ResetState()
                    ' Each condition here can only set View and never lifts it. The order of these
                    ' lines therefore doesn't matter, and any one true condition locks the field.
                    ' A confirmed, cancelled or pending order locks every editable field.
                    If _currentState.IsConfirmedOrCancelled Then .ApproxWeightTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .ApproxWeightTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .CollectionDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .CollectionDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    ' The two location fields are also locked for an existing line, so they can be
                    ' entered only while adding a new line.
                    If _currentState.Edit Then .CollectionLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .CollectionLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .CollectionLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.Edit Then .DeliveryLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .DeliveryLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .DeliveryLocationTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .DeliveryServiceLevelIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .DeliveryServiceLevelIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .LinePriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .LinePriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .NoOfCasesTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .NoOfCasesTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .NoOfPalletsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .NoOfPalletsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .NoteTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .NoteTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .RedsExcVATTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .RedsExcVATTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .RelatedPurchaseOrderIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .RelatedPurchaseOrderIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .RelatedPurchaseOrderIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .RelatedPurchaseOrderIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .ReleaseCodeTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .ReleaseCodeTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsConfirmedOrCancelled Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    If _currentState.IsPending Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    'SaveButton
                    If _currentState.IsConfirmedOrCancelled Then
                        'If the Purchase Order is confirmed or cancelled, disable the save button
                        .MainSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                        'When the Purchase Order is cancelled or confirmed, disable the delete button
                        .MainDeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If
                    ' Save and Delete get the same state lock as the fields. MainCancelButton
                    ' never gets a state lock, so closing stays possible in every state.
                    If _currentState.IsPending Then
                        'If the Purchase Order is pending, disable the save button
                        .MainSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                        'When the Purchase Order is pending, disable the delete button
                        .MainDeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.View
                    End If


                    'Apply the UI state security
                    .ApproxWeightTextBox.ControlPermissions.ApplyPermissionType()
                    .CollectionDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .CollectionLocationTextBox.ControlPermissions.ApplyPermissionType()
                    .DeliveryLocationTextBox.ControlPermissions.ApplyPermissionType()
                    .DeliveryServiceLevelIDComboBox.ControlPermissions.ApplyPermissionType()
                    .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
                    .NoOfCasesTextBox.ControlPermissions.ApplyPermissionType()
                    .NoOfPalletsTextBox.ControlPermissions.ApplyPermissionType()
                    .NoteTextBox.ControlPermissions.ApplyPermissionType()
                    .RedsExcVATTextBox.ControlPermissions.ApplyPermissionType()
                    .ReleaseCodeTextBox.ControlPermissions.ApplyPermissionType()
                    .RelatedPurchaseOrderIDSelector.ControlPermissions.ApplyPermissionType()
                    .RelatedPurchaseOrderIDSelector_Button.ControlPermissions.ApplyPermissionType()
                    .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
                    ' Each control reset at the top has a matching Apply call in this list, so a
                    ' control added to one list also needs a line in the other.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex_ As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex_.ErrorType, ex_.Message, Nothing, ex_.ParameterText, ex_.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'If there are critical errors, select an alternative screen to appear
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Control the functionality when the MainSaveButton is clicked
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

            'Default Settings
            Dim saveSuccessful As Boolean = True
            Dim saveOK As Boolean = True
            Dim isPostSave As Boolean = False

            ' This permission test repeats the one in KeyDown, so a direct click or call cannot
            ' save either while Save lacks full control. If Main_PreSave or Main_Save returns
            ' False, the screen stays open with its data, and no refresh or PostSave follows.
            With _cfg.Fields
                'If the Save button is not enabled (permission control) then exit the routine
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.FullControl Then
                    Exit Sub
                End If

                'Execute the PreSave Function
                If Not _cfg.DataBinder.Main_PreSave() Then
                    Exit Sub
                End If

                'Save The Data Returns True If Successful
                saveSuccessful = _cfg.DataBinder.Main_Save()

                'Set the PostSave flag
                If saveSuccessful = True Then
                    isPostSave = True
                End If

                ' Setting DialogResult does not stop this handler, so PostSave below still runs on
                ' the close-on-save path.
                If saveSuccessful And saveOK Then

                    'User Settings
                    'IsCloseOnSave Logic Branch
                    If _cfg.IsCloseOnSave Then
                        'Make The Close Screen
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else 'IsCloseOnSave
                        If _cfg.IsResetOnSave = False Then
                            'Re-Initialise The Form
                            _cfg.IsInitialised = False
                            ' The ID is copied into the spawn parameters before Refresh so the
                            ' reloaded screen opens this line again.
                            _cfg.SpawnParameters.DeliveryOrderLineID = .DeliveryOrderLineID
                            _cfg.Refresh()
                        End If 'IsResetOnSave
                    End If 'IsCloseOnSave
                End If 'SaveSuccessful

                'Post Save Control Permission Reset
                If isPostSave Then
                    'Execute the PostSave Function
                    _cfg.BusinessLogic.Main_PostSave()
                End If

                ' The reset refresh comes after PostSave because PostSave reads PurchaseOrderID
                ' from the fields. Refreshing first would run the totals against re-initialised
                ' fields.
                If saveSuccessful And saveOK AndAlso _cfg.IsResetOnSave = True Then
                    'Re-Initialise The Form
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With
        End Sub

        ''' <summary>
        ''' Control the functionality when the MainCancelButton is clicked
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            ' Cancel closes at once. No IsDirty test or prompt runs here, and nothing is saved.
            With _cfg.Fields
                'Setting the Main Cancel Button to cancel will close the form
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Control the functionality when the MainDeleteButton is clicked
        ''' </summary>
        ''' <param name="sender">The object that has called this method</param>
        ''' <param name="e">And arguments passed by the calling object</param>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            ' Any answer other than Yes leaves the record in place. On success the dialog closes
            ' with OK, the same result a successful save gives; on failure the screen stays open.
            With _cfg.Fields
                'Confirm delete with user
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then Exit Sub

                'Delete The Data Returns True If Successful
                Dim dataDeleteSuccess As Boolean = False
                dataDeleteSuccess = _cfg.DataBinder.Delete()

                'If the record was deleted successfully close the screen
                If dataDeleteSuccess Then _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub

        ''' <summary>
        ''' Post Save Code.
        ''' ONLY WRITE CODE IN THIS REGION WHEN INSTRUCTED TO DO SO!
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            ' Recalculates the order totals after a save. A missing PurchaseOrderID shows a
            ' message and returns False without calling the procedure. MainSaveButton_Click
            ' ignores the return value, so False here never undoes the save that came before it.
            With _cfg.Fields
                'Handle where the Field Parameter is Null
                If .PurchaseOrderID Is Nothing Then
                    Call MessageBoxHelper.ShowOK("Post Save Field PurchaseOrderID is NULL", False)
                    Return False
                End If

                'Default the return variable to be successful
                Dim successful As Boolean = True

                Dim result As Common.DAL.Framework.ProcResult
                result = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(
                    .PurchaseOrderID,
                    Nothing
                    )
                'Handle any errors
                If Not result.Success Then
                    'This is an IsValid result
                    successful = False
                    'Log the exception
                    If result.IsNotValidation Then
                        ' Validation failures are shown to the user but not logged; other failures
                        ' are both logged and shown.
                        Call MainForm.LogScreenProcResultError(result)
                    End If
                    'Show a message to the user
                    Call MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                Return successful
            End With
        End Function

    End Class

End Namespace
