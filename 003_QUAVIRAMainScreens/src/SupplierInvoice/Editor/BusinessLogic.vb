' Drives a supplier invoice editor screen by reacting to keyboard shortcuts, field edits and Save,
' Cancel and Delete clicks, all through the configuration object passed to the constructor. That
' object supplies the fields, data binder, dialog form and custom methods used here. Each
' field-change handler sets DataBinder.IsDirty and then calls Main_RefreshControlPermissions,
' which uses Main_IsValid to decide whether Save may be pressed. RefreshState separately derives
' the screen state from whether InvoiceID has a value and applies state permissions to the
' supplier selector and main buttons. Most handlers route any exception into the abort-and-close
' flag and then report a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SupplierInvoice.Editor

    Public Class BusinessLogic

#Region " Private Variables "

        ''' <summary>
        ''' Set once in the constructor and never replaced; every member reaches the screen's
        ''' fields, binder and dialog only through this reference.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Public Variables "

        ''' <summary>
        ''' Holds the value computed by the most recent RefreshState call; before that call it holds
        ''' the default for State.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property
        Private _currentState As State

#End Region

#Region " Constructor "

        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region " KeyDown "

        ''' <summary>
        ''' F7 and F8 call SelectNextControl from the active control with opposite flags. F12 and
        ''' F11 only highlight the Save or Cancel button, while Alt+S and Alt+C actually run the
        ''' click logic, and only when that button's current permission is Allow.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    ' Check for some key combinations
                    If e.KeyCode = Keys.F7 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then

                            .Fields.MainSaveButton.Select()
                            ' Goes through the configuration's BusinessLogic with no sender or
                            ' arguments; MainSaveButton_Click reads neither, and it repeats the
                            ' Allow check itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then

                            .Fields.MainCancelButton.Select()
                            ' CancelButton_Click has no permission check of its own, so the check
                            ' above is the only gate on the Alt+C path.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If

                    End If

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type and user message; any other
                ' exception is recorded as Critical. The Finally block then reports the error
                ' whenever the abort flag is set, however it was set.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Event Handlers "

#Region " Button_Click "

        ''' <summary>
        ''' Opens the supplier selector as a dialog, passing Main_IsActive as True only while there
        ''' is no InvoiceID. Cancelling leaves SupplierID and the selector text untouched.
        ''' </summary>
        Public Sub SupplierIDSelectorButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Dim result As ScreenResult = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.Main_IsActive = Not _cfg.Fields.InvoiceID.HasValue, .SupplierID = Nothing})
                If result.Result = DialogResult.Cancel Then Exit Sub

                ' Mark values before, suppressing events to avoid two app.refreshes
                Dim previousSupplierIDValue As Integer? = .SupplierID
                ' With events suppressed, the two assignments below do not run the change handlers
                ' themselves; the single explicit call afterwards does the refresh instead.
                WFSV.IsSuppressEvents = True
                .SupplierID = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierID
                .SupplierIDSelector.Value = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierName
                WFSV.IsSuppressEvents = False

                ' Comparing two nullable integers with <> gives Nothing when either side is
                ' Nothing, and If treats that as False, so the two extra clauses catch a change
                ' between empty and set. For example, previous Nothing and new 5 gives Nothing for
                ' the first clause and True for the second, so the handler runs; 5 then 5, or
                ' Nothing then Nothing, runs nothing.
                If previousSupplierIDValue <> .SupplierID OrElse (Not previousSupplierIDValue.HasValue AndAlso .SupplierID.HasValue) OrElse (previousSupplierIDValue.HasValue AndAlso Not .SupplierID.HasValue) Then _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)


            End With

        End Sub

#End Region

#Region " TextChanged "

        ''' <summary>
        ''' Each simple field handler below marks the binder dirty before refreshing permissions,
        ''' because the refresh reads IsDirty to decide the Save and Cancel state.
        ''' </summary>
        Public Sub InvoiceDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub InvoiceNoTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Runs when the supplier changes and re-derives the currency from the supplier record.
        ''' Clearing the supplier clears CurrencyID, which on its own makes Main_IsValid fail.
        ''' </summary>
        Public Sub SupplierIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Reset the Currency by supplier
                    If .SupplierID.HasValue Then
                        ' The supplier record is fetched again for the currency code below, so the
                        ' ID and the code come from two separate lookups.
                        .CurrencyID = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Supplier.Fields.CURRENCYID, True)
                    Else
                        .CurrencyID = Nothing
                    End If

                    ' Refresh CurrencyCodeTextBox
                    If .SupplierID.HasValue Then
                        .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Supplier.Fields.CURRENCYCODE, True)
                    Else
                        .CurrencyCodeTextBox.Value = Nothing
                    End If

                    ' Set after the currency fields are updated, so the refresh that follows sees
                    ' both the new currency and the dirty flag.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TotalExcVATTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TotalVATTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.SourceLookup)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Validated "

        ''' <summary>
        ''' The custom method runs only when the text differs from the value remembered at the last
        ''' ResetPrevText, so leaving the box again without editing does nothing.
        ''' </summary>
        Public Sub TotalExcVATTextBox_Validated(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Handle the secondary events
                    If .TotalExcVATTextBox.HasTextChanged Then

                        _cfg.CustomMethodResult = _cfg.CustomMethods.TotalExcVATTextBox_Validated(sender, e)
                        ' Throwing here is caught below, which sets abort-and-close and skips
                        ' ResetPrevText; a plain message is only shown and processing continues.
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        .TotalExcVATTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as TotalExcVATTextBox_Validated: the custom method runs only after a
        ''' change, and the remembered text is reset only when that method does not raise a screen
        ''' data exception.
        ''' </summary>
        Public Sub TotalVATTextBox_Validated(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Handle the secondary events
                    If .TotalVATTextBox.HasTextChanged Then

                        _cfg.CustomMethodResult = _cfg.CustomMethods.TotalVATTextBox_Validated(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        .TotalVATTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#End Region

#Region " Button Logic "

        ''' <summary>
        ''' Remembers the dirty flag seen by the last permission refresh; the block below runs only
        ''' when that flag flips.
        ''' </summary>
        Private _mainIsDirty As Boolean

        ''' <summary>
        ''' Save gets Allow only when the binder is dirty and Main_IsValid passes. For example,
        ''' dirty with an empty InvoiceNo gives ReadOnly. Cancel is always Allow, and Delete is
        ''' Allow only once InvoiceID has a value.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim newSaveCancelPermissionType As PermissionType
            Dim newResetPermissionType As PermissionType

            With _cfg.Fields

                ' First work out the values to set
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isScreenValid As Boolean = True

                ' Run the screen specific method
                If Not Main_IsValid() Then isScreenValid = False

                ' Main Save / Cancel 
                If Not _mainIsDirty = isDirty Then

                    _mainIsDirty = isDirty

                    If isDirty Then
                        newSaveCancelPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
                        newResetPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    Else
                        newSaveCancelPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
                        newResetPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
                    End If

                End If

                ' Main Save / Cancel / Reset
                If Not isDirty Or Not isScreenValid Then .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly Else .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow
                ' The caption "&Cancel" marks C as the access key while there are unsaved edits;
                ' otherwise the button's own caption is restored.
                If Not isDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow

                ' Main Delete
                If .InvoiceID.HasValue Then .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow Else .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            End With

        End Sub

        ''' <summary>
        ''' Every required field must be present: invoice date, invoice number, supplier, the three
        ''' totals and currency. Text values are tested only against Nothing, and the first missing
        ''' field returns False.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If Not .InvoiceDateDatePicker.Value.HasValue Then Return False
                If .InvoiceNoTextBox.Value Is Nothing Then Return False
                If Not .SupplierID.HasValue Then Return False
                If .TotalExcVATTextBox.Value Is Nothing Then Return False
                If .TotalIncVATTextBox.Value Is Nothing Then Return False
                If .TotalVATTextBox.Value Is Nothing Then Return False
                If Not .CurrencyID.HasValue Then Return False

            End With

            Return True

        End Function

#End Region

#Region " State "

        ''' <summary>
        ''' Passes the constructor two complementary flags, both derived only from whether InvoiceID
        ''' has a value.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                Return New State(Not .InvoiceID.HasValue, .InvoiceID.HasValue)

            End With
        End Function

        ''' <summary>
        ''' Resets four controls' state permissions, then for the edit state raises the supplier
        ''' selector and its button to ReadWrite. Only after that does it apply the permissions, so
        ''' the override made here is part of what gets applied.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .SupplierIDSelector.ControlPermissions.ResetState()
                    .SupplierIDSelector_Button.ControlPermissions.ResetState()

                    ' Some ReadOnly controls become editable
                    If _currentState.Edit Then .SupplierIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
                    If _currentState.Edit Then .SupplierIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

                    .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
                    .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Critical, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Main: Save / Cancel / Delete / Reset "

        ''' <summary>
        ''' Does nothing unless Save is currently Allow and Main_PreSave succeeds. The result of
        ''' Main_Save decides what follows: with close-on-save the dialog closes with OK, with
        ''' reset-on-save the screen is re-initialised, and otherwise the screen reloads on the
        ''' saved invoice.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim isFormClosing As Boolean = True  ' used to determine whether the form closes
            Dim isFormRefreshing As Boolean = True  ' used to determine whether the values are refreshed
            Dim dataSaved As Boolean = False

            With _cfg.Fields

                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allow Then Exit Sub

                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' A False return from Main_Save skips both blocks below and leaves the screen
                ' exactly as it is.
                isFormClosing = _cfg.DataBinder.Main_Save()
                If isFormClosing Then dataSaved = True

                ' form closing
                If isFormClosing And isFormRefreshing Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised before Refresh makes the screen initialise again.
                        ' Copying InvoiceID into the spawn parameters makes that reload open the
                        ' invoice now held in Fields.InvoiceID.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.InvoiceID = .InvoiceID
                        _cfg.Refresh()
                    End If

                End If

                ' just reset the form
                If isFormClosing And isFormRefreshing AndAlso _cfg.IsResetOnSave Then
                    ' Unlike the branch above, the spawn parameters are left unchanged here, so
                    ' the refresh starts from the parameters the screen was opened with.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                    Exit Sub
                End If

            End With

        End Sub

        ''' <summary>
        ''' Closes the dialog with Cancel straight away, without checking the dirty flag or asking
        ''' for confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub


            End With

        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Any answer other than Yes stops here, before the binder is touched.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If

                Dim deleteResult As Boolean = False
                deleteResult = _cfg.DataBinder.Delete()

                ' The dialog closes with OK only when the binder reports a successful delete;
                ' otherwise it stays open on the same record.
                If deleteResult Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
