' Drives the sales order line editor. It reacts to field edits and key presses, loads the product
' list for the chosen sales order, decides which controls are editable or visible, and saves,
' cancels or deletes the line. Every handler works through the screen configuration held in _cfg,
' using its Fields, DataBinder and CustomMethods. Value edits mark the DataBinder dirty and call
' Main_RefreshControlPermissions, which uses that flag and Main_IsValid to show or hide the
' buttons; RefreshState separately turns the line's confirmed, cancelled and product status into
' state permissions. Most handlers send ScreenDataException and other failures to
' SetAbortAndClose, then raise a critical screen error in Finally. After a successful save or
' delete, PostSaveAndDelete recalculates the line and order totals for the sales order.
#Region " Imports "

Imports QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

#End Region

Namespace SalesOrderLine_Bonded.Editor
''' <summary>
''' Each instance is bound to one screen configuration. Beyond that, it keeps only the State last
''' computed by RefreshState and the edit-mode flag that Main_RefreshControlPermissions holds in a
''' Static local, which in VB lives per instance.
''' </summary>
Public Class BusinessLogic

#Region " Private Members "

    ''' <summary>
    ''' Every handler reads controls through this configuration's Fields and reports failures
    ''' through its abort-and-close members, so it must be supplied before any event is routed to
    ''' this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds whatever RefreshState last stored, so it reflects the current fields only after
    ''' RefreshState has run since the last relevant change, such as a product selection.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property
    ''' <summary>
    ''' Backing field for CurrentState; RefreshState is the only place in this class that writes it.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Only stores the configuration. No control is touched here, so no permissions or state exist
    ''' until the handlers below run.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Custom Actions "

    ''' <summary>
    ''' Opens the purchase order line rotation number selector as a dialog, seeded with the dispatch
    ''' location, the selected product and the related purchase order line. Any result other than
    ''' Cancel passes the selector's fields to the custom PostNav method, and that method's message
    ''' is shown if it has one. Exceptions are logged and swallowed, so this handler never reaches
    ''' the screen's abort-and-close path.
    ''' </summary>
    Public Sub MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Dim result As ScreenResult =
                CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(PurchaseOrderLine_RotationNo.Selector.Configuration),
                    New PurchaseOrderLine_RotationNo.Selector.SpawnParameters() With {
                        .Main_LocationID = _cfg.Fields.DispatchLocationID,
                        .Main_ProductID = _cfg.Fields.ProductIDComboBox.SelectedValue,
                        .PurchaseOrderLineID = _cfg.Fields.RelatedPurchaseOrderLineID
                    })
            ' Only Cancel counts as no selection; OK or any other result goes on. The returned
            ' Fields are cast to the selector's Fields type with DirectCast, so a result of
            ' another type throws, and the Catch below logs it.
            If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(sender, e, DirectCast(result.Fields, Screens.PurchaseOrderLine_RotationNo.Selector.Fields))
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    ' Failures in the custom method or the cast are logged instead of aborting the
                    ' screen, and the handler just ends.
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try
            End If
        End With
    End Sub

#End Region

#Region " Control Actions "

    ''' <summary>
    ''' Maps function keys and Alt shortcuts for the screen. F7 and F8 call SelectNextControl from
    ''' the active control with opposite direction flags; F12 and F11 only highlight the Save and
    ''' Cancel buttons; Alt+S and Alt+C press them. Select Case True runs only the first case that
    ''' matches, so one key press triggers one action.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                Select Case True
                    Case e.KeyCode = Windows.Forms.Keys.F7
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Case e.KeyCode = Windows.Forms.Keys.F8
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    Case e.KeyCode = Keys.F12
                        _cfg.Fields.MainSaveButton.Highlight()
                    ' Comparison binds tighter than And, so this reads as Alt held and key S. The
                    ' shortcut acts only while Save is Editable, the same guard
                    ' MainSaveButton_Click applies, and it passes Nothing for sender and e.
                    Case e.Alt And e.KeyCode = Keys.S
                        With _cfg.Fields.MainSaveButton
                            If .ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                                .Select()
                                Me.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End With
                    Case e.KeyCode = Keys.F11
                        _cfg.Fields.MainCancelButton.Highlight()
                    ' Alt+C uses the same Editable check, this time on the Cancel button, before
                    ' it closes the dialog with Cancel.
                    Case e.Alt And e.KeyCode = Keys.C
                        With _cfg.Fields.MainCancelButton
                            If .ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                                .Select()
                                Me.CancelButton_Click(Nothing, Nothing)
                            End If
                        End With
                End Select
            End With
        Catch scrDataEx As ScreenDataException
            ' A ScreenDataException carries its own error type, message, parameter text and user
            ' message into the abort request. The empty argument leaves that optional parameter at
            ' its default.
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is reported with error type 19 and the exception itself. The
            ' Finally shows the critical-error screen whenever the abort flag is set, including a
            ' flag set before this handler ran.
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a change of sales order. It clears the product, reloads the product list for the
    ''' order and line, and copies the dispatch location, margin floor, delivery and dispatch names,
    ''' default discount and sales user from the sales order into the screen. With no sales order,
    ''' the product box becomes read-only and every copied value is cleared.
    ''' </summary>
    Public Sub SalesOrderID_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Clearing the product first means a product from the previous order cannot stay
                ' selected against a list that no longer has it.
                .ProductIDComboBox.SelectedValue = Nothing
                If .SalesOrderID.HasValue Then
                    ' Only the dependency layer of the box's permissions is set here. RefreshState
                    ' sets the state layer separately.
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                    ' The list is keyed by both the order and the current line ID. The result is
                    ' stored in SCREENDATA.ProductIDComboBox_CACHEITEM, which
                    ' SalesOrderLineID_TextChanged also fills in the same way.
                    SCREENDATA.ProductIDComboBox_CACHEITEM = DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                        ' A failed load becomes a ScreenDataException, which the Catch below turns
                        ' into an abort-and-close of the screen.
                        Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                    Else
                        ' Events are suppressed while the list is filled so that loading does not
                        ' run the product change logic. The reset below runs even if Initialize
                        ' throws.
                        WFSV.IsSuppressEvents = True
                        Try
                            Call .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data,
                                DAL.Silos.Product_BySalesOrder.Fields.PRODUCTID,
                                DAL.Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
                        Finally
                            WFSV.IsSuppressEvents = False
                        End Try
                    End If
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If .SalesOrderID.HasValue Then
                    ' Each block below follows one pattern: read a single column from the sales
                    ' order when an ID is set, otherwise clear the value. DispatchLocationID is
                    ' later passed to the rotation number selector by the rotation button.
                    .DispatchLocationID = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Nullable(Of Integer))(DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONID)
                Else
                    .DispatchLocationID = Nothing
                End If
                If .SalesOrderID.HasValue Then
                    .MarginFloorPercent = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Nullable(Of Decimal))(DAL.Silos.SalesOrder.Fields.MARGINFLOORPERCENT)
                Else
                    .MarginFloorPercent = Nothing
                End If
                If .SalesOrderID.HasValue Then
                    .DeliveryLocationNameTextBox.Value = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.DELIVERYLOCATIONNAME)
                Else
                    .DeliveryLocationNameTextBox.Value = Nothing
                End If
                If .SalesOrderID.HasValue Then
                    ' The stored default discount is divided by 100 before it goes into the box,
                    ' so an order default of 12.5 shows as 0.125. A null default stays Nothing,
                    ' because arithmetic on Nullable(Of Decimal) passes Nothing through.
                    .DiscPercentTextBox.Value = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Nullable(Of Decimal))(DAL.Silos.SalesOrder.Fields.DEFAULTDISCPERCENT) / 100
                Else
                    .DiscPercentTextBox.Value = Nothing
                End If
                ' Calling the discount handler here marks the record dirty and refreshes the Save,
                ' Cancel and Delete permissions once the new default discount is in place.
                Me.DiscPercentTextBox_TextChanged(sender, e)
                If .SalesOrderID.HasValue Then
                    .DispatchLocationNameTextBox.Value = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME)
                Else
                    .DispatchLocationNameTextBox.Value = Nothing
                End If
                If .SalesOrderID.HasValue Then
                    .SaleByUserDisplayNameTextBox.Value = DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME)
                Else
                    .SaleByUserDisplayNameTextBox.Value = Nothing
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the product list when the line ID changes. It uses the same query and cache as
    ''' SalesOrderID_TextChanged but copies no sales order values. The list still depends on
    ''' SalesOrderID: with none, the product box is cleared and made read-only.
    ''' </summary>
    Public Sub SalesOrderLineID_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                .ProductIDComboBox.SelectedValue = Nothing
                If .SalesOrderID.HasValue Then
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                    SCREENDATA.ProductIDComboBox_CACHEITEM = DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                    Else
                        WFSV.IsSuppressEvents = True
                        Call .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data,
                            DAL.Silos.Product_BySalesOrder.Fields.PRODUCTID,
                            DAL.Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
                        WFSV.IsSuppressEvents = False
                    End If
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Each plain TextChanged handler does two things: it flags the record dirty and recomputes the
    ''' Save, Cancel and Delete permissions. IsDirty must be set first, because
    ''' Main_RefreshControlPermissions reads it to decide edit mode.
    ''' </summary>
    Public Sub BatchQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Batch size is one of the values Main_IsValid requires, so emptying it hides Save on the
    ''' refresh below, even while the record is dirty.
    ''' </summary>
    Public Sub BatchSizeTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Main_IsValid does not check rotation number, extra quantity, notes or requested quantity.
    ''' Editing any of them alone makes Save visible whenever the required fields are already
    ''' filled.
    ''' </summary>
    Public Sub DeliveryRotationNoTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ExtraQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ItemPriceTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Item quantity is also required, so clearing it hides Save until it is filled again.
    ''' </summary>
    Public Sub ItemQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub NotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RequestedQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' SalesOrderID_TextChanged also calls this directly after copying in a default discount, so
    ''' choosing an order is enough to put the screen into edit mode.
    ''' </summary>
    Public Sub DiscPercentTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the product's item cost price, marks the record dirty, refreshes button
    ''' permissions, recomputes state and then hands over to the custom method. RefreshState reads
    ''' the new selection, so the rotation button's visibility follows the product just chosen.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' When the product is cleared, the cost price is cleared too, so the previous
                ' product's cost cannot remain.
                If .ProductIDComboBox.SelectedValue.HasValue Then
                    .ItemCostPrice = DataLayer.Product.Get(.ProductIDComboBox.SelectedValue).GetSingleValue(Of Nullable(Of Decimal))(DAL.Silos.Product.Fields.ITEMCOSTPRICE)
                Else
                    .ItemCostPrice = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Call Me.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ValueChanged)

                Me.RefreshState()
                ' The custom method runs after the built-in updates. A result marked
                ' IsScreenDataException is rethrown so it takes the abort-and-close route; any
                ' other message is only shown.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                Else
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the custom validation only when the text has changed since the last accepted value,
    ''' then calls ResetPrevText so that leaving the box again without an edit does not repeat it. A
    ''' screen data exception from the custom result jumps to the Catch and skips ResetPrevText, so
    ''' the next Validated runs the check again.
    ''' </summary>
    Public Sub BatchQtyTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .BatchQtyTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .BatchQtyTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub BatchSizeTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .BatchSizeTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.BatchSizeTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .BatchSizeTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ExtraQtyTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .ExtraQtyTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .ExtraQtyTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Item price follows the same changed-text pattern. Price, quantity and batch size are also
    ''' the text fields Main_IsValid requires before Save is shown.
    ''' </summary>
    Public Sub ItemPriceTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .ItemPriceTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .ItemPriceTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ItemQtyTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .ItemQtyTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .ItemQtyTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub DiscPercentTextBox_Validated(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .DiscPercentTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.DiscPercentTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .DiscPercentTextBox.ResetPrevText()
                End If
            End With
        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Refresh Permissions "

    ''' <summary>
    ''' Sets the modal permission layer of the Save, Cancel and Delete buttons. Save shows only when
    ''' the record is dirty and Main_IsValid passes. Cancel is always editable. Delete shows only
    ''' for a line that already has an ID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        ' A Static local keeps its value between calls on this instance and starts False, so the
        ' first call made while dirty counts as entering edit mode.
        Static previousInEditMode As Boolean
        With _cfg.Fields

            Dim inEditMode As Boolean = _cfg.DataBinder.IsDirty
            Dim statePermissionType As CloudStreet.WinForms.Security.PermissionType
            Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType

            Dim isValid As Boolean = True
            If Not Me.Main_IsValid() Then isValid = False

            If inEditMode <> previousInEditMode Then
                'Entering or leaving Edit Mode
                previousInEditMode = inEditMode
                If inEditMode Then
                    statePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                    modalPermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
                Else
                    statePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                    modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
                End If
            End If

            ' Example: a new line with order, product, batch size, price and quantity set but no
            ' edit yet keeps Save hidden. Typing in Notes sets IsDirty, and the refresh that
            ' follows shows Save.
            If (Not inEditMode) OrElse (Not isValid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            End If

            ' Outside edit mode the Cancel caption returns to its default. While editing it reads
            ' &Cancel, where the ampersand makes C the keyboard mnemonic.
            If Not inEditMode Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

            ' A line without an ID has not been stored, so Delete stays hidden for it.
            If .SalesOrderLineID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when a sales order, batch size, item price, item quantity and product are
    ''' all present, and returns False at the first one missing. It tests presence only, so a
    ''' quantity of zero passes.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .SalesOrderID.HasValue Then Return False
            If .BatchSizeTextBox.Value Is Nothing Then Return False
            If .ItemPriceTextBox.Value Is Nothing Then Return False
            If .ItemQtyTextBox.Value Is Nothing Then Return False
            If Not .ProductIDComboBox.SelectedValue.HasValue Then Return False
            Return True
        End With
    End Function

#End Region

#Region " State Handling "


    ''' <summary>
    ''' Packs the flags that RefreshState branches on into a State. isNew and isExisting are exact
    ''' opposites, both taken from whether the line has an ID. A line counts as
    ''' confirmed-or-cancelled when IsConfirmed matches True through ExactMatch or IsCancelled is
    ''' set.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim isNew As Boolean = Not .SalesOrderLineID.HasValue
            Dim isExisting As Boolean = .SalesOrderLineID.HasValue
            Dim hasNoProductID As Boolean = Not .ProductIDComboBox.SelectedValue.HasValue
            Dim isConfirmedOrCancelled As Boolean =
                CBool(QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmed, True) OrElse .IsCancelled)
            ' Example: IsConfirmed False, IsCancelled False and an empty list price box give True,
            ' and RefreshState then locks the discount box. Once a list price is present, this
            ' flag no longer locks the discount.
            Dim notConfirmedOrCancelledAndNoItemListPrice As Boolean =
                CBool(QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmed, False) AndAlso Not .IsCancelled AndAlso .ItemListPriceTextBox.Value Is Nothing)

            Return New State(isNew,
                             isExisting,
                             hasNoProductID,
                             isConfirmedOrCancelled,
                             notConfirmedOrCancelledAndNoItemListPrice)
        End With
    End Function

    ''' <summary>
    ''' Recomputes the State and applies it as the state permission layer of the editable controls
    ''' and of the Save, Delete and rotation buttons. The branches below only ever restrict a
    ''' control. Without the reset first, a control locked by an earlier state would stay locked
    ''' after that state ended.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                'Save the state
                _currentState = Me.GetState()

                'Start with state independent permissions
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .BatchQtyTextBox.ControlPermissions.ResetState()
                .BatchSizeTextBox.ControlPermissions.ResetState()
                .DeliveryRotationNoTextBox.ControlPermissions.ResetState()
                .ExtraQtyTextBox.ControlPermissions.ResetState()
                .ItemPriceTextBox.ControlPermissions.ResetState()
                .ItemQtyTextBox.ControlPermissions.ResetState()
                .NotesTextBox.ControlPermissions.ResetState()
                .RequestedQtyTextBox.ControlPermissions.ResetState()
                .DiscPercentTextBox.ControlPermissions.ResetState()
                .ProductIDComboBox.ControlPermissions.ResetState()
                .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ResetState()

                'Apply changes based on State
                If _currentState.IsConfirmedOrCancelled Then
                    .BatchQtyTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .BatchSizeTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .DiscPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                ' The discount box is locked in either of two cases: a confirmed or cancelled line
                ' (above), or an open line with no item list price (here).
                If _currentState.NotConfirmedOrCancelledAndNoItemListPrice Then
                    .DiscPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ExtraQtyTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ItemPriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ItemQtyTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .NotesTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .ProductIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .RequestedQtyTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    ' A confirmed or cancelled line makes Save and Delete read-only at the state
                    ' layer. This is separate from the modal layer that
                    ' Main_RefreshControlPermissions sets on the same buttons.
                    .MainSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                    .MainDeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.RecordReadOnly
                End If
                ' The rotation button is hidden when no product is selected, since it would pass
                ' the selected product to the selector. It is also hidden for confirmed or
                ' cancelled lines.
                If _currentState.HasNoProductID Then
                    .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
                End If
                If _currentState.IsConfirmedOrCancelled Then
                    .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.NotVisible
                End If

                'Override State Permission to Stabilise, with the User Permission
                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .RequestedQtyTextBox.ControlPermissions.ApplyPermissionType()
                .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch scrDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrDataEx.ErrorType, scrDataEx.Message, , scrDataEx.ParameterText, scrDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Save / Delete "

    ''' <summary>
    ''' Saves in stages and stops at the first one that refuses. Save must be Editable, the
    ''' DataBinder's Main_PreSave must pass, and the custom Main_PreSave must succeed; an exception
    ''' from it is logged and also stops the save. After Main_Save succeeds, IsCloseOnSave and
    ''' IsResetOnSave decide whether the dialog closes with OK, reloads the same line, or resets
    ''' below. Totals are recalculated before any reset.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
        Dim result1 As Boolean = True
        Dim result2 As Boolean = True
        Dim saved As Boolean = False
        With _cfg.Fields

            ' This guard also covers the Alt+S path in KeyDown. Save's permission already reflects
            ' both validity and the confirmed or cancelled state.
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then Exit Sub
            If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
            ' If Main_Save returns False, every later step is skipped and the dialog stays open
            ' with its current values.
            result1 = _cfg.DataBinder.Main_Save()
            If result1 Then saved = True

            If result1 And result2 Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    ' When the screen neither closes nor resets, it is reinitialised around the
                    ' saved line. Copying the line ID into SpawnParameters makes the refresh load
                    ' this line rather than whatever the screen was opened with.
                    If Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
                        _cfg.Refresh()
                    End If
                End If
            End If
            ' Totals are recalculated only when Main_Save succeeded. This runs after the reload
            ' above but before the reset below.
            If saved Then _cfg.BusinessLogic.PostSaveAndDelete()
            If result1 And result2 Then
                ' With IsResetOnSave, the screen is reinitialised and SpawnParameters is left
                ' untouched for this refresh.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel through the dialog form; no check for unsaved changes happens
    ''' here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then deletes through the DataBinder. On success it closes the dialog
    ''' with OK and recalculates the totals of the sales order. Answering No, or a failed delete,
    ''' leaves the dialog open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                Dim saved As Boolean = False
                saved = _cfg.DataBinder.Delete()
                If saved Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
                ' PostSaveAndDelete reads SalesOrderID from the screen fields, so it recalculates
                ' totals for the order still shown on the screen.
                If saved Then _cfg.BusinessLogic.PostSaveAndDelete()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Recalculates totals in a fixed order, first the sales order lines and then the sales order,
    ''' both keyed by SalesOrderID. A failing step does not stop the next one. Each failure shows
    ''' its user message, is logged only when it is not a validation failure, and makes the function
    ''' return False.
    ''' </summary>
    Friend Function PostSaveAndDelete() As Boolean
        Dim success As Boolean = True
        Dim result As Global.QUAVIRA.Common.DAL.Framework.ProcResult
        With _cfg.Fields

            result = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
            If Not result.Success Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
            ' Order totals still run after the line totals even if the line step failed. Each
            ' failure shows its own message.
            result = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
            If Not result.Success Then
                success = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
        End With
        Return success
    End Function

#End Region

End Class
End Namespace
