Option Explicit On

Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.LookupBoxes
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Constants.Control
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Helpers.Enumerations
Imports CloudStreet.WinForms.Controls.TreeViews
Imports QUAVIRA.Common.Helpers.Formatting
Imports QUAVIRA.Common.Helpers.Converting

Namespace SalesOrderLine_GiftVoucher.Editor

''' <summary>
''' Business rules for the gift-voucher order line editor: keyboard shortcuts, dirty tracking,
''' permission and state rules, and save and delete handling, including recalculating totals
''' afterwards.
''' </summary>
Public Class BusinessLogic

#Region " Properties "

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

    ''' <summary>
    ''' Holds the state from the most recent RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Construction "

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Events "

    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                ' Deal with the F7 key.
                '
                If e.KeyCode = Keys.F7 Then
                    ' F7 and F8 move focus in opposite directions from the active control.
                    .SelectNextControl(.Screen.ActiveControl, False)
                    Exit Sub
                End If

                ' Deal with the F8 key.
                '
                If e.KeyCode = Keys.F8 Then
                    .SelectNextControl(.Screen.ActiveControl, True)
                    Exit Sub
                End If

                ' Highlight the main save button.
                '
                If e.KeyCode = Keys.F12 Then
                    .Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.S Then

                    ' Check we have permission to save and execute this method.
                    '
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        ' Selecting the button first moves focus off the field being edited, so
                        ' that field's leave and validation events fire before the save reads its
                        ' value.
                        .Fields.MainSaveButton.Select()
                        ' The handler ignores sender and e, so Nothing is passed. It re-checks the
                        ' permission itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                ' Highlight the main cancel button.
                '
                If e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.C Then

                    ' Check we have permission to cancel and execute this method.
                    '
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        .Fields.MainCancelButton.Select()
                        ' Cancel closes the dialog straight away and drops any unsaved edits,
                        ' without asking.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch ex As ScreenDataException
            ' ScreenDataException carries its own user-facing text; any other exception is passed
            ' whole. The Finally block reports a critical error once, whichever catch ran.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ProductTypeID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' Default values.
                '
                If .ProductTypeID.HasValue Then
                    ' Clearing the name when there is no product type stops a stale name from a
                    ' previous product being shown.
                    .ProductFullNameTextBox.Value = RENNONOR.DataLayer.Product_SimpleList.Get(False, False, .ProductTypeID).GetSingleValue(Of String)(Product_SimpleList.Fields.PRODUCTFULLNAME, True)
                Else
                    .ProductFullNameTextBox.Value = Nothing
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Page field.
                '
                If .SalesOrderID.HasValue Then
                    ' These lookups fill display-only fields and do not mark the binder dirty, so
                    ' loading an order does not count as an unsaved edit. IsWebShopSaleLocation
                    ' feeds GetState.
                    .IsWebShopSaleLocation = RENNONOR.DataLayer.SalesOrder_Editor.Get(.SalesOrderID).GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISWEBSHOPSALELOCATION, True)
                Else
                    .IsWebShopSaleLocation = False
                End If

                ' Page field.
                '
                If .SalesOrderID.HasValue Then
                    ' Both order lookups run only when an order ID is present; otherwise the
                    ' fields are blanked.
                    .DispatchLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME, True)
                Else
                    .DispatchLocationNameTextBox.Value = Nothing
                End If

                ' Page field.
                '
                If .SalesOrderID.HasValue Then
                    .SaleByUserDisplayNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME, True)
                Else
                    .SaleByUserDisplayNameTextBox.Value = Nothing
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ItemPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' TextChanged also fires when the value is set from code, not only when the user
            ' types. Any change marks the record dirty and re-evaluates whether Save is shown.
            With _cfg.Fields


                ' Data binder.
                '
                _cfg.DataBinder.IsDirty = True

                ' Set control permissions.
                '
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields


                ' Data binder.
                '
                _cfg.DataBinder.IsDirty = True

                ' Set control permissions.
                '
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub WooCommerceVoucherNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields


                ' Data binder.
                '
                _cfg.DataBinder.IsDirty = True

                ' Set control permissions.
                '
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Data Control Permissions "

    ''' <summary>
    ''' This method is used to set/refresh control permissions that are dependant on data held within the 
    ''' Main tab. Execute this method when one or more controls within the Main tab 
    ''' are changed by the user. This includes child grids.
    ''' </summary>
    ''' <param name="userInteractionType"></param>
    ''' <remarks></remarks>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Unknown, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            ' Define variables and set default values.
            '
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            ' Static keeps its value between calls on this screen instance, so the block below
            ' runs only when the dirty flag changes, not on every refresh.
            Static previousIsDirty As Boolean
            Dim isValid As Boolean = True
            Dim updatePermissionType As PermissionType
            Dim createPermissionType As PermissionType

            ' Data has not been validated as yet.
            '
            If Not Main_IsValid() Then
                isValid = False
            End If

            ' Check if the data has been modified.
            ' If the data has been modified then we always want to re-evaluate control permissions.
            '
            If isDirty <> previousIsDirty Then
                ' Only a change of the dirty flag updates these two values; otherwise they keep
                ' their defaults.
                previousIsDirty = isDirty
                If isDirty Then
                    updatePermissionType = PermissionType.Readable
                    createPermissionType = PermissionType.NotVisible
                Else
                    updatePermissionType = PermissionType.Editable
                    createPermissionType = PermissionType.Editable
                End If
            End If

            ' SalesOrderLine - Save Button
            '
            ' On initialisation EVERYTHING gets enabled. All code must
            ' disable controls if the state indicates otherwise. Therefore
            ' don't include "Not .DataBinder.IsInitialised" in the below IF clause.
            '
            If isDirty AndAlso isValid Then
                ' A freshly loaded, unedited line never shows Save, because isDirty starts out
                ' False.
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
            End If

            If Not isDirty Then
                ' The "&" makes Alt+C the accelerator, matching the Alt+C handling in KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays available whether or not there are unsaved changes.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            ' SalesOrderLine - Delete Button
            '
            If .SalesOrderLineID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
            End If

        End With
    End Sub

    Public Function Main_IsValid() As Boolean
        With _cfg.Fields

            ' Order and item price are required; notes and voucher number are optional. A price of
            ' zero passes, only a missing price fails.
            If Not .SalesOrderID.HasValue Then Return False
            If .ItemPriceTextBox.Value Is Nothing Then Return False

            Return True
        End With
    End Function

#End Region

#Region " Control State "

    Protected Function GetState() As State
        With _cfg.Fields

            ' A line with no ID has not been saved yet, so the screen is in insert mode.
            Dim isInsertMode As Boolean = Not .SalesOrderLineID.HasValue
            Dim isEditMode As Boolean = .SalesOrderLineID.HasValue
            ' Confirmed goes through ExactMatch against True, while cancelled is used as it
            ' stands. Either one locks the fields, Save and Delete.
            Dim isConfirmedOrCancelled As Boolean = GeneralHelpers.ExactMatch(.IsConfirmed, True) Or .IsCancelled
            Dim isNotWebShopSaleLocation As Boolean = GeneralHelpers.ExactMatch(.IsWebShopSaleLocation, False)

            Return New State(isInsertMode, isEditMode, isConfirmedOrCancelled, isNotWebShopSaleLocation)

        End With
    End Function

#End Region

#Region " Handle Control State "

    ''' <summary>
    ''' Only ever call this sub from 'Configuration.RefreshControlPermissions()' or
    ''' from the various '_TextChange' events present within this file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' Get state.
                '
                _currentState = GetState()

                ' Reset control permissions before reapplying.
                '
                .MainSaveButton.ControlPermissions.ResetState()
                ' Every state permission is reset before being reapplied. Without this, a lock set
                ' while the order was confirmed or cancelled would stay in place after the state
                ' changes.
                .MainDeleteButton.ControlPermissions.ResetState()
                .ItemPriceTextBox.ControlPermissions.ResetState()
                .NotesTextBox.ControlPermissions.ResetState()
                .WooCommerceVoucherNoTextBox.ControlPermissions.ResetState()


                ' Confirmed or cancelled orders make the price, notes and voucher number
                ' read-only.
                If _currentState.IsConfirmedOrCancelled Then .ItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Readable
                If _currentState.IsConfirmedOrCancelled Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Readable
                If _currentState.IsConfirmedOrCancelled Then .WooCommerceVoucherNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Readable

                ' The voucher number is locked for any sale that is not a web-shop sale, whether
                ' or not the order is confirmed. Only web-shop lines can edit it.
                If _currentState.IsNotWebShopSaleLocation Then .WooCommerceVoucherNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Readable

                ' Save and Delete are locked on confirmed or cancelled orders.
                If _currentState.IsConfirmedOrCancelled Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Readable
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Readable
                End If

                ' Set the datacontrol permissions.
                '
                .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .WooCommerceVoucherNoTextBox.ControlPermissions.ApplyPermissionType()

                ' Set command button control permissions.
                '
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                ' The cancel button is never reset or locked by state, so the user can always
                ' leave the screen, even on a confirmed or cancelled order.
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Screen Buttons "

    ' ++
    ' The main screen button click has been disabled until 
    ' all command buttons are ready to be clicked. Omitting this
    ' logic was causing the user to use the button prematurely.
    ' --
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim isValid As Boolean = True
        Dim dataModified As Boolean = False

        ' Is button 'visible'.
        '
        With _cfg.Fields
            ' This guard also covers calls that do not come through the button. The method does
            ' nothing while Save is hidden (clean or invalid data) or locked by state.
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then Exit Sub

            ' Validate data within the tab. Note all main sections must be validated
            ' in the ADA editor but this can be optional in the winform editor.
            '
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            ' Save data to the database.
            '
            success = _cfg.DataBinder.Main_Save()
            If success Then
                dataModified = True
            End If

            ' Close window if there were no errors using the 'dialogresult' property.
            '
            If success And isValid Then
                ' There are three outcomes after a save: close the dialog, reload the saved
                ' record, or, further down, reset the page.
                If _cfg.IsCloseOnSave Then

                    ' Close window.
                    '
                    _cfg.DialogForm.DialogResult = DialogResult.OK

                ElseIf Not _cfg.IsResetOnSave Then

                    ' Refresh page with newly inserted primary key
                    '
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID

                    _cfg.Refresh()
                End If
            End If

            ' Process validation outside of the main save scope.
            ' Some existing screens are using a strange technique whereby they 
            ' return the user to the editor screen.
            '
            If dataModified Then
                ' Totals are recalculated only after a successful save. Here that is after the
                ' reload above but before the reset below. A failure there shows a message but
                ' does not undo the saved line.
                _cfg.BusinessLogic.PostSaveAndDelete()
            End If

            If success And isValid Then
                ' Unlike the reload above, the reset runs after the totals have been recalculated.
                If _cfg.IsResetOnSave Then

                    ' Forces a page reset
                    '
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            ' Close window.
            '
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Answering No leaves the record and the totals unchanged.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then

                ' Perform the delete
                '
                Dim ok As Boolean = False
                ok = _cfg.DataBinder.Delete()

                ' Close window.
                '
                If ok Then
                    ' A failed delete keeps the window open and skips the totals recalculation.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

                ' Process validation outside of the main delete scope.
                ' An example of validation is when the user deletes a silo record
                ' when related child silo rows exist.
                '
                If ok Then _cfg.BusinessLogic.PostSaveAndDelete()
            End If
        End With
    End Sub


    ''' <summary>
    ''' Line totals are recalculated first, then order totals. The second call runs even if the
    ''' first fails, so the user may see two messages. Returns False if either call fails.
    ''' </summary>
    Friend Function PostSaveAndDelete() As Boolean
        With _cfg.Fields

            ' Variables.
            '
            Dim result As ProcResult
            Dim success As Boolean = True

            result = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
            If Not result.Success Then

                ' Set outcome.
                '
                success = False

                ' Only non-validation failures are logged. Validation failures are only shown to
                ' the user.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_GiftVoucher\SalesOrderLine_GiftVoucher.Editor\BusinessLogic.vb", "PostSaveAndDelete")
                MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If

            result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
            If Not result.Success Then

                ' Set outcome.
                '
                success = False

                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_GiftVoucher\SalesOrderLine_GiftVoucher.Editor\BusinessLogic.vb", "PostSaveAndDelete")
                MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If

            Return success

        End With

    End Function

#End Region

End Class

End Namespace
