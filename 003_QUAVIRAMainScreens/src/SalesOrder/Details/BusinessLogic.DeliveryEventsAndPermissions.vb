' Reacts to edits on the sales order's delivery-details controls and keeps the screen's modal
' lockdown and its save and cancel buttons in step with whether there is unsaved data. Each change
' handler marks the data binder dirty and asks DeliveryDetails_RefreshControlPermissions to
' re-evaluate the controls. The two VAT boxes instead recompute through the shared CalcVAT custom
' method, and only when their text has actually changed. Main_RefreshControlPermissions and
' SalesOrderLine_RefreshControlPermissions compare the current dirty state with a cached copy, so
' the app-wide lock of other windows, menus, tabs and action buttons is applied only when that
' state flips, while save and cancel are set on every call. Every handler routes failures through
' _cfg.SetAbortAndClose and then MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Enums.Shared
Imports QUAVIRA.Common.Collections
Imports QUAVIRA.Common.Extensions
Imports CloudStreet.WinForms.Extensions.Collections
Imports CloudStreet.WinForms.Screens

Namespace SalesOrder.Details
Partial Public Class BusinessLogic

#Region " Properties/Fields "
    ''' <summary>
    ''' Last dirty state for which the Main tab's modal lock was applied; it starts False, so
    ''' refreshes while the screen is clean change nothing until the first edit makes it dirty.
    ''' </summary>
    Private _Main_IsDirty_CachedValue As Boolean
    ''' <summary>
    ''' Same cached dirty flag for the SalesOrderLine tab, kept separate from the Main one so each
    ''' tab detects its own transitions.
    ''' </summary>
    Private _SalesOrderLine_IsDirty_CachedValue As Boolean
#End Region

#Region " Events "

    ''' <summary>
    ''' Like the other TextChanged handlers, this runs on every text change, so each typed character
    ''' re-marks the binder dirty and re-runs the delivery permission refresh.
    ''' </summary>
    Public Sub DeliveryLastNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Dirty is set before the refresh because the refresh reads the binder's dirty
                ' state to decide the save and cancel buttons and the modal lock.
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            ' Screen-data errors keep their error type, parameter text and user-facing message
            ' when handed to the abort path.
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            ' Any other exception is passed whole, with the type and message arguments left at
            ' their defaults.
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            ' Runs even after a caught error; the screen is handed to the main form's
            ' critical-error handling only when an abort was flagged, so a normal change never
            ' reaches it.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub DeliveryMethodIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' The calculated delivery cost is cleared both when the method is emptied and when
                ' a method is picked, so a cost worked out for the previous method is not left
                ' showing.
                If Not .DeliveryMethodIDComboBox.SelectedValue.HasValue Then
                    .CalcDeliveryCostTextBox.Value = Nothing
                End If
                If .DeliveryMethodIDComboBox.SelectedValue.HasValue Then
                    .CalcDeliveryCostTextBox.Value = Nothing
                End If
                ' Marked dirty after the cost is cleared, so the refresh below sees both changes.
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub GiftMsgTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub OverrideDeliveryCostTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub PersonalMsgTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub PickListMsgTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ScheduledDispatchDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handled like the text boxes, with one extra step after the permission refresh.
    ''' </summary>
    Public Sub DeliveryAddressIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)
                ' Address and contact changes also call RefreshState after the permission refresh,
                ' which the other delivery handlers do not.
                RefreshState()

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub DeliveryContactIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                DeliveryDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)
                RefreshState()

            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fires when focus leaves the ex-VAT delivery box after validation.
    ''' </summary>
    Public Sub DeliveryExcVatTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' HasTextChanged compares against the text remembered by ResetPrevText, so tabbing
                ' through the box without editing does not trigger a VAT recalculation.
                If .DeliveryExcVatTextBox.HasTextChanged Then
                    ' The sender and event args are passed unchanged to CalcVAT, which the inc-VAT
                    ' box's handler also calls.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcVAT(sender, e)

                    ' A result flagged as a screen-data error is rethrown so it reaches the same
                    ' abort path as any other ScreenDataException.
                    If _cfg.CustomMethodResult.IsScreenDataException() Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    End If

                    ' A message from the calculation is shown in an OK box, and processing then
                    ' continues.
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    ' Re-baselines the remembered text so the next Validated only recalculates
                    ' after a further edit; an exception thrown earlier skips this, leaving the
                    ' old baseline in place.
                    .DeliveryExcVatTextBox.ResetPrevText()
                End If
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the ex-VAT handler for the inc-VAT box, using the same CalcVAT method and the same
    ''' reset of the remembered text.
    ''' </summary>
    Public Sub DeliveryIncVATTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If .DeliveryIncVATTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcVAT(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException() Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    End If

                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    .DeliveryIncVATTextBox.ResetPrevText()
                End If
            End With
        Catch ex1 As ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " Control Permissions "

    ''' <summary>
    ''' Sets the Main tab's modal state and its save and cancel buttons from the binder's dirty flag
    ''' and from Main_IsValid.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            ' Read once and used for both the transition check and the button rules below.
            Dim prevIsDirty As Boolean = _cfg.DataBinder.IsDirty()
            Dim enableSaveButton As Boolean

            enableSaveButton = True
            ' Validity affects only the save button; a dirty but invalid screen still locks the
            ' rest of the application.
            If Not Main_IsValid() Then
                enableSaveButton = False
            End If

            ' The block below runs only when the dirty state differs from the last one applied:
            ' with a cached False and a current True, the lock is applied once, and further edits
            ' while dirty skip it until the flag clears.
            If prevIsDirty <> _Main_IsDirty_CachedValue Then
                _Main_IsDirty_CachedValue = prevIsDirty
                ' Keeps the main form modal for as long as there are unsaved changes.
                App.MainForm.IsModal = prevIsDirty

                Dim screenTabPermissionType As PermissionType
                Dim buttonPermissionType As PermissionType

                ' When dirty, other windows, the menus and the tab become read-only and the listed
                ' action buttons are disabled; when clean, all are re-enabled.
                If prevIsDirty Then
                    screenTabPermissionType = PermissionType.Readonly
                    buttonPermissionType = PermissionType.Disabled
                Else
                    screenTabPermissionType = PermissionType.Enabled
                    buttonPermissionType = PermissionType.Enabled
                End If

                ' The same tab permission type is applied to the inactive windows and to both
                ' menus, so navigation away is blocked together.
                App.MainForm.SetNonActiveWindows(screenTabPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenTabPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenTabPermissionType

                ' Only the "Main" tab's modal type is set here; the sales order line refresh sets
                ' "SalesOrderLine".
                SetScreenTabModalPermissionType("Main", screenTabPermissionType)

                'Buttons
                .AddSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .EditSalesOrder_ProcessButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .AddBondedPickListButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_ViewClientInvoiceSummaryButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditSellingClientButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditClientButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditContactButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditAddressButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditClientReceipt_BalanceButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_EditBondedPickListButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .Main_AddAddressButton.ControlPermissions.ModalPermissionType = buttonPermissionType
            End If

            ' Save needs both unsaved and valid data: dirty and valid gives Enabled, while dirty
            ' but invalid, or clean, gives Disabled.
            If prevIsDirty AndAlso enableSaveButton Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Cancel is usable whenever there are changes, and also for an order with no
            ' SalesOrderID yet; a clean order with an ID gives Disabled, and a clean order without
            ' one gives Enabled.
            If prevIsDirty OrElse Not .SalesOrderID.HasValue Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sales order line version of the Main refresh, which also counts edits in SalesOrderLineGrid
    ''' as unsaved changes and validates with SalesOrderLineGrid_IsValid.
    ''' </summary>
    Public Sub SalesOrderLine_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim prevIsDirty As Boolean = _cfg.DataBinder.IsDirty()

            ' Grid edits alone make the tab dirty, even when the binder is clean.
            If _cfg.Fields.SalesOrderLineGrid.IsDirty Then prevIsDirty = True
            Dim enableSaveButton As Boolean

            enableSaveButton = True
            If Not SalesOrderLineGrid_IsValid() Then
                enableSaveButton = False
            End If

            ' Uses its own cache, so a transition already applied by the Main refresh is applied
            ' again here when this tab's state flips.
            If prevIsDirty <> _SalesOrderLine_IsDirty_CachedValue Then
                _SalesOrderLine_IsDirty_CachedValue = prevIsDirty
                ' Both refresh methods write App.MainForm.IsModal, so the last one to see a
                ' transition decides it.
                App.MainForm.IsModal = prevIsDirty

                Dim screenTabPermissionType As PermissionType
                Dim buttonPermissionType As PermissionType

                ' The grid's edit-line action button below takes the tab type, which is Readonly
                ' when dirty, rather than the button type.
                If prevIsDirty Then
                    screenTabPermissionType = PermissionType.Readonly
                    buttonPermissionType = PermissionType.Disabled
                Else
                    screenTabPermissionType = PermissionType.Enabled
                    buttonPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(screenTabPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenTabPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenTabPermissionType

                ' Only the "SalesOrderLine" tab's modal type is set here.
                SetScreenTabModalPermissionType("SalesOrderLine", screenTabPermissionType)

                'Buttons
                .AddSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .EditSalesOrder_ProcessButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .AddBondedPickListButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                .SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                'Action buttons
                Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ModalPermissionType = screenTabPermissionType
            End If

            ' Same rule as the Main save button, but the grid's dirty state counts towards it.
            If prevIsDirty AndAlso enableSaveButton Then
                .SalesOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .SalesOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' As on the Main tab, cancel stays available for an order with no SalesOrderID yet.
            If prevIsDirty OrElse Not .SalesOrderID.HasValue Then
                .SalesOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .SalesOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Called on every refresh, outside the transition block, so the grid's permissions are
            ' re-applied even when the dirty state has not changed.
            .SalesOrderLineGrid.ApplyPermissionType()
        End With
    End Sub

#End Region

End Class
End Namespace
