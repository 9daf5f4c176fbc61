' Runs the behaviour behind a broking sales-order-line editor dialog. It handles keyboard
' shortcuts, reloads the product list and order header values when the sales order or line
' changes, and marks the screen dirty on edits. It passes validated edits to the custom-method
' hooks, keeps the Save, Cancel and Delete buttons in step with dirty and valid state, and locks
' fields once the line is confirmed or cancelled. Every handler reads and writes screen fields
' through the shared Configuration, which also carries the data binder, the custom methods and the
' abort flag. Event handlers catch errors into SetAbortAndClose, then end in a Finally that hands
' the screen to MainForm.ScreenCriticalError when that flag is set.
Imports QUAVIRA.Common.Constants
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.Extensions
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.GridViews
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Screens.SalesOrderLine_Broking
Imports QUAVIRA.Main.Screens.SalesOrderLine_Broking.Editor


Namespace SalesOrderLine_Broking.Editor

''' <summary>
''' Stateless apart from the Configuration it is given and the last computed State, so one instance
''' serves the whole life of one editor screen.
''' </summary>
Public Class BusinessLogic

#Region "Declarations"
    ''' <summary>
    ''' Shared screen context: fields, data binder, dialog form, spawn parameters, custom methods
    ''' and the abort-and-close flag are all reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Snapshot taken by the last RefreshState call; it stays Nothing until RefreshState has run
    ''' once.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
    Get
        Return _currentState
    End Get
    End Property
    Private _currentState As State

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only stores the configuration; no controls are touched until an event handler or
    ''' RefreshState runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Custom Control Events"

    ''' <summary>
    ''' Shortcut dispatcher for the editor. F7 and F8 both move focus forward, because each passes
    ''' True to SelectNextControl. F12 and F11 only highlight Save and Cancel. Alt+S and Alt+C
    ''' actually run the button handlers, and only when that button currently has FullAccess.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainSaveButton.Select()
                        ' Calls the click handler directly with Nothing for sender and e;
                        ' MainSaveButton_Click repeats the permission check and passes these
                        ' Nothing arguments on to the PreSave custom method.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are forwarded so the critical-error screen can show the specific failure; any
            ' other exception is recorded as GeneralErrorType.Other with the exception attached.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, Nothing, ex)
        Finally
            ' Runs in Finally so it fires whichever catch set the flag, and also if the flag was
            ' already set by earlier code on this screen.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When the sales order changes, the product choice is cleared and the product list is rebuilt
    ''' for the new order. Then the order's VAT flag, dispatch location and sales user are copied
    ''' onto the line screen. With no sales order the product combo is dropped to LoadOnly and the
    ''' header values are cleared.
    ''' </summary>
    Public Sub SalesOrderID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                ' Cleared first so a product picked for the previous order cannot survive into a
                ' list that may not contain it.
                .ProductIDComboBox.SelectedValue = Nothing


                If .SalesOrderID.HasValue Then
                    ' Check the dependency permission before populating the options

                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess

                    ' The list depends on both the order and the current line ID, and the result
                    ' is kept in SCREENDATA so later code can reuse it without another query.
                    SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)

                    ' Abort if we did not get the ProductIDComboBox options successfully
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                    End If

                    ' Events are suppressed while the combo is filled so loading the options does
                    ' not fire ProductIDComboBox_SelectedValueChanged, which would mark the screen
                    ' dirty and run the custom method.
                    WFSV.IsSuppressEvents = True
                    .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Product_BySalesOrder.Fields.PRODUCTID,
                                                  Product_BySalesOrder.Fields.PRODUCTFULLNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.LoadOnly

                End If


                ' Each of these three lines calls SalesOrder.Get separately, so the order is read
                ' three times. Because If infers Boolean from its true branch, PriceHasVAT gets
                ' False, not Nothing, when there is no sales order.
                .PriceHasVAT = If(.SalesOrderID.HasValue, RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.PRICEHASVAT), Nothing)
                .DispatchLocationNameTextBox.Value = If(.SalesOrderID.HasValue, RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME), Nothing)
                .SaleByUserDisplayNameTextBox.Value = If(.SalesOrderID.HasValue, RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME), Nothing)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


    ''' <summary>
    ''' Same product-list rebuild as SalesOrderID_TextChanged. It is still gated on SalesOrderID, so
    ''' a line ID without an order leaves the combo LoadOnly. It does not refresh the order header
    ''' fields.
    ''' </summary>
    Public Sub SalesOrderLineID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                ' Clearing here does not go through the event suppression flag, so
                ' SelectedValueChanged may fire and mark the screen dirty.
                .ProductIDComboBox.SelectedValue = Nothing


                If .SalesOrderID.HasValue Then
                    ' Check the dependency permission before populating the options

                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess

                    SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)

                    ' Abort if we did not get the ProductIDComboBox options successfully
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Product_BySalesOrder.Fields.PRODUCTID,
                                                  Product_BySalesOrder.Fields.PRODUCTFULLNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.LoadOnly

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


    ''' <summary>
    ''' This and the following TextChanged handlers share one pattern. Any keystroke marks the
    ''' binder dirty, then the button permissions are recalculated, so Save becomes available as
    ''' soon as the screen is dirty and Main_IsValid passes.
    ''' </summary>
    Public Sub BatchQtyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                ' UserInteractionType.Nothing is passed because this is a plain edit, not a grid
                ' or button action.
                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub BrokingItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ExtraQtyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ItemQtyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the text boxes, a product change also calls the
    ''' ProductIDComboBox_SelectedValueChanged custom method after the permissions are refreshed.
    ''' The button state therefore reflects the new product before any custom logic runs.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True ' This is so that gets turned on when the user changes something in the screen. Comment out if you do not want the screen to be dirty.

                Main_RefreshControlPermissions(UserInteractionType.Nothing)


                ' A result flagged as a screen-data exception is turned into a real exception so
                ' it reaches the catch below and aborts the screen; a result that only has a
                ' message is shown and the handler carries on.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' This and the following Validated handlers share one pattern. The custom hook runs only when
    ''' the text differs from the value recorded at the last ResetPrevText. Leaving the field
    ''' without editing it therefore does nothing.
    ''' </summary>
    Public Sub BatchQtyTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' For example, with ItemPrice going from 10 to 12 HasTextChanged is True and the
                ' hook runs; tabbing through again afterwards finds no change because the previous
                ' text was reset to 12.
                If .BatchQtyTextBox.HasTextChanged Then

                    _cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


                    ' Reached only if the hook did not throw. After a screen-data failure the
                    ' previous text is not reset, so the same change counts as
                    ' unchanged-since-last-check no longer and would be validated again.
                    .BatchQtyTextBox.ResetPrevText()

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub BrokingItemPriceTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If .BrokingItemPriceTextBox.HasTextChanged Then

                    _cfg.CustomMethodResult = _cfg.CustomMethods.BrokingItemPriceTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


                    .BrokingItemPriceTextBox.ResetPrevText()

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ExtraQtyTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If .ExtraQtyTextBox.HasTextChanged Then

                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


                    .ExtraQtyTextBox.ResetPrevText()

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ItemPriceTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If .ItemPriceTextBox.HasTextChanged Then

                    _cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


                    .ItemPriceTextBox.ResetPrevText()

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub ItemQtyTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If .ItemQtyTextBox.HasTextChanged Then

                    _cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


                    .ItemQtyTextBox.ResetPrevText()

                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


#End Region

#Region "Screen Specific Methods"

    ''' <summary>
    ''' Recomputes the modal permissions of the three main buttons from the binder's dirty flag,
    ''' Main_IsValid and whether the line already exists. It is called after every edit, so it also
    ''' acts as the screen's dirty check.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        ' This sub is also called as a CheckDirty.

        Static IsDirtyLast As Boolean ' To detect IsDirty state changes, last time
        Dim dirtyLoadPermissionType, dirtySavePermissionType As PermissionType
        Dim isValid As Boolean = True ' Assume VALID

        With _cfg.Fields

            ' IsDirtyLast is a Static local, so it keeps its value between calls on this instance
            ' and lets the block below react only when the dirty flag flips.
            Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty

            ' Check for VALIDITY
            '   Get all dependent and contextual permission types BEFORE deciding to save
            If Not Main_IsValid() Then isValid = False

            ' Get the Dirty Load and Save permission ONLY if it has changed
            If IsDirty <> IsDirtyLast Then
                ' The load and save permission values computed in this block are local and are not
                ' applied to any control here.
                IsDirtyLast = IsDirty

                If IsDirty Then
                    ' NOT validated yet, but can be
                    dirtyLoadPermissionType = PermissionType.LoadOnly
                    dirtySavePermissionType = PermissionType.NoAccess

                Else
                    ' Nothing accept or validation to be done
                    dirtyLoadPermissionType = PermissionType.FullAccess
                    dirtySavePermissionType = PermissionType.FullAccess

                End If
            End If

            ' SAVE button (with CONFIRM)
            If IsDirty AndAlso isValid Then
                ' OK to save and validated
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
            Else
                ' DISABLED: not valid!
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If


            ' CANCEL button
            If Not IsDirty Then
                ' A clean screen restores the button's default caption. A dirty screen shows
                ' "&Cancel", which makes Alt+C its mnemonic.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always left usable so the dialog can be closed whatever the validity.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess

            ' DELETE button (ONLY exists)
            If .SalesOrderLineID.HasValue Then
                ' Delete needs an existing line: a new, unsaved line has no SalesOrderLineID and
                ' gets NoAccess.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If

        End With

    End Sub

    ''' <summary>
    ''' Required fields are BatchSize, SalesOrderID, BrokingItemPrice, ItemPrice, ItemQty and
    ''' ProductID. Batch quantity, extra quantity and notes may be empty. The checks stop at the
    ''' first missing value, so for example an empty ItemQty returns False even if the product is
    ''' also missing.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        ' Returns FALSE if a required value is missing

        With _cfg.Fields
            If Not .BatchSize.HasValue Then
                Return False
            ElseIf Not .SalesOrderID.HasValue Then
                Return False
            ElseIf .BrokingItemPriceTextBox.Value Is Nothing Then
                Return False
            ElseIf .ItemPriceTextBox.Value Is Nothing Then
                Return False
            ElseIf .ItemQtyTextBox.Value Is Nothing Then
                Return False
            ElseIf Not .ProductIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Builds the screen state from the loaded line. The line is new when it has no
    ''' SalesOrderLineID and existing when it has one. The third value, read back as
    ''' IsConfirmedOrCancelled, is true when IsConfirmed matches True exactly or IsCancelled is set.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Not .SalesOrderLineID.HasValue, .SalesOrderLineID.HasValue, (GeneralHelpers.ExactMatch(.IsConfirmed, True) OrElse .IsCancelled))
        End With

    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' Stored in the field so CurrentState reports the same snapshot that the
                ' permissions below were based on.
                _currentState = GetState()


                ' Reset control permission state
                .MainSaveButton.ControlPermissions.ResetState()
                ' Every control that gets a state override here is reset first. The Cancel button
                ' and the stock quantity box are not part of this pass.
                .MainDeleteButton.ControlPermissions.ResetState()
                .BatchQtyTextBox.ControlPermissions.ResetState()
                .BrokingItemPriceTextBox.ControlPermissions.ResetState()
                .ExtraQtyTextBox.ControlPermissions.ResetState()
                .ItemPriceTextBox.ControlPermissions.ResetState()
                .ItemQtyTextBox.ControlPermissions.ResetState()
                .NotesTextBox.ControlPermissions.ResetState()
                .ProductIDComboBox.ControlPermissions.ResetState()

                ' A confirmed or cancelled line makes every editable field LoadOnly, so its values
                ' can be seen but not changed.
                If _currentState.IsConfirmedOrCancelled Then
                    .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .BrokingItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ExtraQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If


                ' Now get the state permissions to override the permissions. Override only if
                '   the state is more restrictive.
                If _currentState.IsConfirmedOrCancelled Then
                    ' Save and Delete are restricted as well, so a confirmed or cancelled line
                    ' cannot be saved again or deleted from this screen.
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.LoadOnly
                End If

                ' Now apply permission and access type to the state
                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                ' Apply runs only after all overrides are set, so each control takes its final
                ' combined permission in one step.
                .BrokingItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()


            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(GeneralErrorType.Other, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Main Form Event Handling"

    ''' <summary>
    ''' The save pipeline runs in this order: permission check, binder PreSave, custom PreSave,
    ''' binder Main_Save, then close, redisplay or reset, and finally the total recalculation.
    ''' okToSaveAndConfirm is never changed, so success depends only on Main_Save.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        ' Options
        Dim okToSaveAndConfirm As Boolean = True ' Local variable
        Dim okToCommit As Boolean = True ' Local variable
        Dim isSaved As Boolean = False ' Defaults to not saved

        With _cfg.Fields

            ' Checked here as well as in KeyDown because a direct button click skips that path.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.FullAccess Then

                Return
            End If


            ' A False from the binder's PreSave stops the save silently; any message is left to
            ' the binder.
            If Not _cfg.DataBinder.Main_PreSave() Then Return

            Try
                ' A custom PreSave that fails shows its message if it has one. One that throws is
                ' logged through MainForm.LogCustomMethodException and the save is abandoned
                ' without closing the screen.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Return
                End If
            Catch ex As Exception
                ' Handled locally rather than by SetAbortAndClose, so a faulty custom hook blocks
                ' only this save attempt and leaves the screen open.
                MainForm.LogCustomMethodException(ex)
                Return
            End Try

            ' Validate and save changes
            okToCommit = _cfg.DataBinder.Main_Save()

            ' Did any change occur?
            If okToCommit Then isSaved = True


            ' Save and SAM handler. One of these could be called.
            If okToCommit And okToSaveAndConfirm Then
                ' Exactly one outcome applies. Close-on-save ends the dialog with OK. Otherwise,
                ' unless reset-on-save is set, the screen is reinitialised on the same line.
                ' Reset-on-save is handled after the totals are recalculated.
                If _cfg.IsCloseOnSave Then
                    ' CLOSE the form
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    ' REDISPLAY item (as long as NOT CLOSE on SAVE)

                    _cfg.IsInitialised = False
                    ' The line ID is copied into the spawn parameters before Refresh, so the
                    ' reload opens the line that was just saved.
                    _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
                    _cfg.Refresh()
                End If

            End If

            ' POST the save and delete (outside of the SAVE scope)
            If isSaved Then _cfg.BusinessLogic.PostSaveAndDelete()

            ' Was the save successful?
            If okToCommit And okToSaveAndConfirm Then
                ' The SAVE WAS HANDLED. RESET and ready for the next entry
                If _cfg.IsResetOnSave Then
                    ' Reset the screen
                    _cfg.IsInitialised = False

                    ' Reinitialises the screen for the next entry; the spawn parameters are left
                    ' as they were.
                    _cfg.Refresh()
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' No dirty check or prompt is made, so unsaved edits are discarded when the dialog returns
    ''' Cancel.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Close the form
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With

    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' Nothing happens unless the user answers Yes.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = System.Windows.Forms.DialogResult.Yes Then
                Dim delete As Boolean = False

                ' Totals are recalculated only when the binder reports a successful delete.
                delete = _cfg.DataBinder.Delete()

                If delete Then
                    ' CLOSE the form
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

                ' POST the save and delete (outside of the SAVE scope)
                If delete Then _cfg.BusinessLogic.PostSaveAndDelete()

            End If
        End With

    End Sub

#End Region

#Region "Screen Support Methods"

    ''' <summary>
    ''' Colours the stock quantity box from its traffic light ID and then reapplies that box's
    ''' permissions.
    ''' </summary>
    Friend Sub ApplyTrafficLight()

        With _cfg.Fields

            ' Defaults are set before the ID check so a record without a traffic light ID does not
            ' keep the colours of the previous record.
            .StockQtyTextBox.ForeColor = New Color
            .StockQtyTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

            If .StockQtyTrafficLightID.HasValue Then
                .StockQtyTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.StockQtyTrafficLightID)
                .StockQtyTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.StockQtyTrafficLightID)
            End If

            .StockQtyTextBox.ControlPermissions.ApplyPermissionType()

        End With


    End Sub

    ''' <summary>
    ''' Recalculates totals for the current SalesOrderID, first at line level and then at order
    ''' level. Both procedures run even if the first one fails. Each failure shows its user message
    ''' and is logged only when it is not a validation failure.
    ''' </summary>
    Friend Function PostSaveAndDelete() As Boolean
        Dim result As ProcResult
        Dim success As Boolean = True


        With _cfg.Fields

            ' SALESORDERLINE_CALCTOTALS

            result = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
            ' A failed procedure clears success but does not stop the second recalculation.
            If Not result.Success Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If

            ' SALESORDER_CALCTOTALS

            result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
            If Not result.Success Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If
        End With

        ' True only when both procedures succeeded; MainSaveButton_Click and DeleteButton_Click
        ' call this without reading the result.
        Return success

    End Function

#End Region


End Class

End Namespace
