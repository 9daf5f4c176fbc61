' Drives the purchase order line editor: it reacts to key presses and control events, keeps the
' dependent combo boxes (supplier, then product, then supplier quote) in step, marks the screen
' dirty on edits and recomputes which controls and buttons may be used. The text box TextChanged
' handlers and the two combo box handlers set the data binder's dirty flag and call
' Main_RefreshControlPermissions, which uses that flag and Main_IsValid to set the modal layer of
' the Save, Cancel and Delete buttons. RefreshState builds a State from the current field values
' and sets the state layer of each state-driven control. All methods work through the shared
' Configuration in _cfg, which carries the fields, data binder, custom methods and dialog form.
' The key, change and validation handlers and RefreshState share one error pattern: any exception
' is recorded through SetAbortAndClose, and the Finally block hands the screen to
' MainForm.ScreenCriticalError whenever the abort flag is set.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Structures.Constants
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrderLine.Editor

    ''' <summary>
    ''' Holds no data of its own besides the configuration and the last computed State; every
    ''' control value is read from and written to _cfg.Fields, so each handler sees whatever earlier
    ''' handlers left there.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Only stores the configuration; nothing is loaded or computed here, so CurrentState stays
        ''' unset until RefreshState runs.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Shared screen configuration used by every method; KeyDown and DeleteButton_Click reach
        ''' the click handlers and PostDelete through its BusinessLogic member rather than through
        ''' Me.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Written only by RefreshState from GetState, then read by RefreshState's permission rules
        ''' and exposed through CurrentState.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Returns the State stored by the last RefreshState without recomputing it, so it lags
        ''' behind field edits; within this class only a product selection change calls
        ''' RefreshState.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region " KeyDown "

        ''' <summary>
        ''' Maps function keys and Alt shortcuts for the screen. Select Case True takes the first
        ''' case whose expression is True, so at most one action runs per key press. Alt+S and Alt+C
        ''' run the real click handlers, but only when the button's current permission is Full, so a
        ''' button that is not fully enabled cannot be triggered from the keyboard.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try

                With _cfg

                    Select Case True

                        Case e.KeyCode = Keys.F7
                            ' F7 and F8 pass False and True respectively to SelectNextControl,
                            ' starting from the screen's active control.
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                        Case e.KeyCode = Keys.F8
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                        ' F12 and F11 only highlight their buttons; they do not run save or
                        ' cancel.
                        Case e.KeyCode = Keys.F12
                            _cfg.Fields.MainSaveButton.Highlight()

                        ' VB gives = higher precedence than And, so this reads as e.Alt And
                        ' (e.KeyCode = Keys.S), and both must be true.
                        Case e.Alt And e.KeyCode = Keys.S

                            'If the Save button is enabled, let's push it
                            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                                .Fields.MainSaveButton.Select()
                                ' Selecting the button first moves focus off the active editor,
                                ' which in WinForms lets that editor's Validated event fire before
                                ' the save logic runs; sender and e are passed as Nothing and
                                ' MainSaveButton_Click hands them to the custom methods unchanged.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If

                        Case e.KeyCode = Keys.F11
                            _cfg.Fields.MainCancelButton.Highlight()

                        Case e.Alt And e.KeyCode = Keys.C

                            'If the Cancel button is enabled, let's push it
                            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                                .Fields.MainCancelButton.Select()
                                ' CancelButton_Click ignores its arguments and only sets
                                ' DialogResult to Cancel.
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If

                    End Select

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, which are forwarded; any other exception is recorded as UnExpected
                ' together with the exception object.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on every outcome and checks the shared abort flag, so the critical-error
                ' exit happens whenever the flag is set on the configuration, not only when this
                ' call set it.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " PurchaseOrderID_TextChanged "

        ''' <summary>
        ''' Copies the parent purchase order's header values into this line's fields whenever the
        ''' order ID changes, and clears them all when there is no order ID. Each field does its own
        ''' PurchaseOrder.Get lookup keyed on the same ID. StockTypeID and SupplierID are each
        ''' followed by their change handler so the dependent combo boxes are rebuilt; those
        ''' handlers have their own Try blocks, so an error inside them is handled there and does
        ''' not stop the remaining header fields being filled.
        ''' </summary>
        Public Sub PurchaseOrderID_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'populates lookup fields from related CaheItem, 
                    'this is used to refresh control click actions

                    'populate DeliveryLocationIDTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        ' Integer? keeps a missing delivery location as Nothing rather than 0;
                        ' Main_IsValid rejects a line whose DeliveryLocationID has no value.
                        .DeliveryLocationID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID, True)
                    Else
                        .DeliveryLocationID = Nothing
                    End If

                    'populate InBondDeliveryCheckBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        ' Read as a plain Boolean, so the cleared case uses False rather than
                        ' Nothing; GetState compares this value to True.
                        .InBondDelivery = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.INBONDDELIVERY, True)
                    Else
                        .InBondDelivery = False
                    End If

                    'populate StockTypeIDTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        .StockTypeID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.STOCKTYPEID, True)
                    Else
                        .StockTypeID = Nothing
                    End If
                    ' Called after StockTypeID is set but before SupplierID is updated, so the
                    ' supplier-quote check in that handler still sees the previous SupplierID; the
                    ' SupplierID_TextChanged call below repeats the check once both values are
                    ' current.
                    Me.StockTypeID_TextChanged(sender, e)

                    'populate SupplierIDTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        .SupplierID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SUPPLIERID, True)
                    Else
                        .SupplierID = Nothing
                    End If
                    ' Rebuilds the product list for the new supplier, clears the product selection
                    ' and then re-evaluates the supplier-quote combo box with the updated stock
                    ' type and supplier.
                    Me.SupplierID_TextChanged(sender, e)

                    'populate CurrencyCodeTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        ' The currency code, delivery location name, order date, stock type name
                        ' and supplier name are copies of header values; of these only
                        ' CurrencyCodeTextBox is checked by Main_IsValid.
                        .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.CURRENCYCODE, True)
                    Else
                        .CurrencyCodeTextBox.Value = Nothing
                    End If

                    'populate DeliveryLocationNameTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        .DeliveryLocationNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONNAME, True)
                    Else
                        .DeliveryLocationNameTextBox.Value = Nothing
                    End If

                    'populate OrderDateTimeTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        ' DateTime? lets an order without a date show as empty instead of
                        ' DateTime's default value.
                        .OrderDateTimeTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.ORDERDATETIME, True)
                    Else
                        .OrderDateTimeTextBox.Value = Nothing
                    End If

                    'populate StockTypeNameTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        .StockTypeNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.STOCKTYPENAME, True)
                    Else
                        .StockTypeNameTextBox.Value = Nothing
                    End If

                    'populate SupplierNameTextBox and set visibility
                    If .PurchaseOrderID.HasValue Then
                        .SupplierNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)
                    Else
                        .SupplierNameTextBox.Value = Nothing
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchPriceTextBox_TextChanged "

        ''' <summary>
        ''' Every text change marks the binder dirty and recalculates button permissions, so Save
        ''' becomes available as soon as the data is both changed and passes Main_IsValid; the price
        ''' recalculation itself waits for BatchPriceTextBox_Validated.
        ''' </summary>
        Public Sub BatchPriceTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    ' IsDirty is set before the refresh because Main_RefreshControlPermissions
                    ' reads it to decide Save's permission and Cancel's caption.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchQtyTextBox_TextChanged "

        ''' <summary>
        ''' Same dirty-and-refresh step as the other text boxes; the item quantity recalculation
        ''' runs later in BatchQtyTextBox_Validated.
        ''' </summary>
        Public Sub BatchQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchSizeTextBox_TextChanged "

        ''' <summary>
        ''' Only flags the change; CalcItemQty is run from BatchSizeTextBox_Validated once the user
        ''' leaves the field.
        ''' </summary>
        Public Sub BatchSizeTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " DeliveryRotationNoTextBox_TextChanged "

        ''' <summary>
        ''' DeliveryRotationNoTextBox has no Validated handler here, so editing it only changes the
        ''' dirty flag and button permissions; RefreshState can lock it for several states.
        ''' </summary>
        Public Sub DeliveryRotationNoTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " ExtraQtyTextBox_TextChanged "

        ''' <summary>
        ''' Extra quantity edits are marked dirty here and passed to CalcItemQty on validation.
        ''' </summary>
        Public Sub ExtraQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " ItemQtyTextBox_TextChanged "

        ''' <summary>
        ''' Item quantity edits are marked dirty here; on validation they go to CalcBatchQty,
        ''' whereas the batch fields go through CalcItemQty.
        ''' </summary>
        Public Sub ItemQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " NotesTextBox_TextChanged "

        ''' <summary>
        ''' Notes are not checked by Main_IsValid, so a notes-only edit makes Save available when
        ''' the mandatory fields already hold values.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " StockTypeID_TextChanged "

        ''' <summary>
        ''' Rebuilds the supplier-quote combo box when the stock type changes. The current quote
        ''' selection is always cleared first; the list is reloaded only when product, stock type
        ''' and supplier all have values, otherwise the combo box's dependency layer drops to View.
        ''' The query receives a flag that is True while PurchaseOrderLineID is Nothing, meaning a
        ''' new line, plus the product, stock type and supplier IDs.
        ''' </summary>
        Public Sub StockTypeID_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    ' Clearing first stops a quote picked under the old stock type from staying
                    ' selected against a list filtered by the new one.
                    .SupplierQuoteIDComboBox.SelectedValue = Nothing
                    'if stockTypeID dependent controls have a value, enable depentant control and populate datasource

                    If .ProductIDComboBox.SelectedValue IsNot Nothing And
                      .StockTypeID IsNot Nothing And
                      .SupplierID IsNot Nothing Then
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                        ' Stored in SCREENDATA, the same slot SupplierID_TextChanged and
                        ' ProductIDComboBox_SelectedValueChanged write; a failed result becomes a
                        ' ScreenDataException, which the Catch below turns into an
                        ' abort-and-close.
                        SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierPrice_SimpleList.Get(.PurchaseOrderLineID Is Nothing, CType(.ProductIDComboBox.SelectedValue, Integer?), .StockTypeID, .SupplierID)
                        If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
                        ' IsSuppressEvents is set True only for the duration of Initialize and set
                        ' back to False straight after loading the list.
                        WFSV.IsSuppressEvents = True
                        .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERQUOTEID, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERPRICETEXT)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With any input missing no list is loaded, so the combo box keeps its
                        ' previous data source while its dependency layer is set to View instead
                        ' of Full.
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " SupplierID_TextChanged "

        ''' <summary>
        ''' Cascades a supplier change down two levels: the product list is reloaded for the new
        ''' supplier, then the supplier-quote list is re-evaluated. Both selections are cleared
        ''' before their lists are rebuilt, and each combo box's dependency layer falls back to View
        ''' when its inputs are missing.
        ''' </summary>
        Public Sub SupplierID_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    ' If no data in child dataset, set related master datasource and clear binding control

                    .ProductIDComboBox.SelectedValue = Nothing
                    'if dependent control has a value, enable depentant control and populate datasource

                    If .SupplierID IsNot Nothing Then
                        .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                        ' The product list is requested with the new-line flag, True and Nothing
                        ' besides the supplier ID; a failed result aborts the screen through the
                        ' Catch below.
                        SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(.PurchaseOrderLineID Is Nothing, True, Nothing, .SupplierID)
                        If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                    ' If no data in child dataset, set related master datasource and clear binding control

                    .SupplierQuoteIDComboBox.SelectedValue = Nothing
                    'if dependent control has a value, enable depentant control and populate datasource

                    If .ProductIDComboBox.SelectedValue IsNot Nothing And
                      .StockTypeID IsNot Nothing And
                      .SupplierID IsNot Nothing Then
                        ' Because the product selection was cleared above, this branch loads
                        ' quotes only if the product combo box still has a selected value after
                        ' Initialize; otherwise the quote combo box goes to View until a product
                        ' is picked.
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                        SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierPrice_SimpleList.Get(.PurchaseOrderLineID Is Nothing, CType(.ProductIDComboBox.SelectedValue, Integer?), .StockTypeID, .SupplierID)
                        If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERQUOTEID, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERPRICETEXT)
                        WFSV.IsSuppressEvents = False
                    Else
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " ProductIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Reloads the supplier-quote list for the newly picked product, then marks the screen
        ''' dirty, refreshes button permissions and recomputes State through RefreshState, since
        ''' State depends on the selected product's HASSUPPLIERPRICE flag. It is the only handler in
        ''' this class that calls RefreshState.
        ''' </summary>
        Public Sub ProductIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    ' If no data in child dataset, set related master datasource and clear binding control

                    .SupplierQuoteIDComboBox.SelectedValue = Nothing
                    'if dependent control has a value, enable depentant control and populate datasource

                    If .ProductIDComboBox.SelectedValue IsNot Nothing And
                      .StockTypeID IsNot Nothing And
                      .SupplierID IsNot Nothing Then
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                        SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierPrice_SimpleList.Get(.PurchaseOrderLineID Is Nothing, CType(.ProductIDComboBox.SelectedValue, Integer?), .StockTypeID, .SupplierID)
                        If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERQUOTEID, Silos.SupplierPrice_SimpleList.Fields.SUPPLIERPRICETEXT)
                        WFSV.IsSuppressEvents = False
                    Else
                        .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                    ' Together with the next line this clears the quote selection whether or not a
                    ' product is selected, so after any product change a quote has to be chosen
                    ' again from the reloaded list.
                    If .ProductIDComboBox.SelectedValue Is Nothing Then .SupplierQuoteIDComboBox.SelectedValue = Nothing

                    'clear dependent controls if required
                    If .ProductIDComboBox.SelectedValue IsNot Nothing Then .SupplierQuoteIDComboBox.SelectedValue = Nothing

                    ' Dirty flag and permissions are updated after the quote list is settled, so
                    ' Main_IsValid sees the final product selection.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()
                    ' RefreshState runs last so GetState reads the new product row; with no
                    ' product selected, the OrElse in GetState skips reading SelectedDataRow.
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " SupplierQuoteIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Marks the screen dirty, then hands the new quote to the custom method of the same name.
        ''' A result flagged as a screen-data exception is rethrown and ends in abort-and-close; a
        ''' result with a message is shown in an OK box and the screen carries on.
        ''' </summary>
        Public Sub SupplierQuoteIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()

                    ' CustomMethodResult is one slot on _cfg shared by every custom-method call,
                    ' so it only reflects the most recent call.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SupplierQuoteIDComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchPriceTextBox_Validated "

        ''' <summary>
        ''' Runs CalcLinePrice only when HasTextChanged reports an edit since the last reset, so
        ''' tabbing through the field without typing does nothing. ResetPrevText then makes the
        ''' current text the new baseline; it is skipped when the custom method throws or its result
        ''' is rethrown, so the field still counts as changed at the next validation.
        ''' </summary>
        Public Sub BatchPriceTextBox_Validated(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .BatchPriceTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.CalcLinePrice(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        .BatchPriceTextBox.ResetPrevText()
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchQtyTextBox_Validated "

        ''' <summary>
        ''' Batch quantity, batch size and extra quantity share the CalcItemQty custom method; each
        ''' handler resets only its own text box's baseline.
        ''' </summary>
        Public Sub BatchQtyTextBox_Validated(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .BatchQtyTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        .BatchQtyTextBox.ResetPrevText()
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " BatchSizeTextBox_Validated "

        ''' <summary>
        ''' Same flow as BatchQtyTextBox_Validated with CalcItemQty; only BatchSizeTextBox's
        ''' previous text is reset.
        ''' </summary>
        Public Sub BatchSizeTextBox_Validated(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .BatchSizeTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        .BatchSizeTextBox.ResetPrevText()
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " ExtraQtyTextBox_Validated "

        ''' <summary>
        ''' ExtraQtyTextBox also goes through CalcItemQty, with sender passed through unchanged to
        ''' the custom method.
        ''' </summary>
        Public Sub ExtraQtyTextBox_Validated(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .ExtraQtyTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        .ExtraQtyTextBox.ResetPrevText()
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " ItemQtyTextBox_Validated "

        ''' <summary>
        ''' Item quantity is the only field that calls CalcBatchQty; result handling and the
        ''' baseline reset match the other Validated handlers.
        ''' </summary>
        Public Sub ItemQtyTextBox_Validated(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .ItemQtyTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.CalcBatchQty(sender, e)
                        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        .ItemQtyTextBox.ResetPrevText()
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region
#Region " Main_RefreshControlPermissions "

        ''' <summary>
        ''' Recomputes the modal layer of the Save, Cancel and Delete buttons from the dirty flag,
        ''' Main_IsValid and whether the line already exists. Save is Full only when dirty and
        ''' valid; Cancel is always Full but is captioned &amp;Cancel while dirty and reset to its
        ''' default caption otherwise; Delete is Full only when PurchaseOrderLineID is set. Example:
        ''' a new line with every mandatory field filled, after one edit, gives dirty True and valid
        ''' True, so Save is Full and Delete Disabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.NotSet, Optional ByVal gridName As String = Nothing)
            ' A Static local keeps its value between calls on this instance, starting at False, so
            ' the block below runs only on calls where the dirty flag differs from the previous
            ' call's.
            Static dataBoundValue As Boolean

            With _cfg.Fields

                Dim permissionValue_Edit As PermissionType
                Dim permissionValue_AddEdit As PermissionType

                ' Dirty is read once so every rule below works from the same snapshot.
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                Dim valid As Boolean = True

                'Datatype Validations
                If Not Main_IsValid() Then valid = False

                'Apply caption and permissions based on mode
                If dirty <> dataBoundValue Then
                    ' Recording the new value makes this a change detector: two calls in a row
                    ' with the same dirty value skip the block on the second one.
                    dataBoundValue = dirty
                    If dirty Then
                        permissionValue_Edit = PermissionType.View
                        permissionValue_AddEdit = PermissionType.Disabled
                    Else
                        permissionValue_Edit = PermissionType.Full
                        permissionValue_AddEdit = PermissionType.Full
                    End If
                End If

                'ApplySaveButton Permissions
                If dirty AndAlso valid Then
                    'Global Modal Rule
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    'Global Modal Rule
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                'Apply Main Cancel Button Permissions
                If Not dirty Then
                    'Global Modal Rule
                    .MainCancelButton.ResetCaption()
                Else
                    'Global Modal Rule
                    .MainCancelButton.Caption = "&Cancel"
                End If

                'Global Modal Rule
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full

                'Apply Main Delete Button Permissions

                If .PurchaseOrderLineID IsNot Nothing Then
                    'Global Modal Rule
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    'Global Modal Rule
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


            End With
        End Sub

#End Region
#Region " Main_IsValid "

        ''' <summary>
        ''' Returns False at the first missing key or mandatory value and True only when all are
        ''' present: the parent PurchaseOrderID, the five price and quantity text boxes,
        ''' DeliveryLocationID, StockTypeID, the currency code and a selected product. SupplierID,
        ''' supplier quote, delivery rotation number and notes are not required here. Only presence
        ''' is tested, not ranges, so a quantity of zero passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                'Enforce Key Fields
                If Not .PurchaseOrderID.HasValue Then Return False

                'Enforce Mandatory fields
                If .BatchPriceTextBox.Value Is Nothing Then Return False
                If .BatchQtyTextBox.Value Is Nothing Then Return False
                If .BatchSizeTextBox.Value Is Nothing Then Return False
                If .ExtraQtyTextBox.Value Is Nothing Then Return False
                If .ItemQtyTextBox.Value Is Nothing Then Return False
                If Not .DeliveryLocationID.HasValue Then Return False
                If Not .StockTypeID.HasValue Then Return False
                If .CurrencyCodeTextBox.Value Is Nothing Then Return False
                If Not .ProductIDComboBox.SelectedValue.HasValue Then Return False

            End With
            Return True
        End Function

#End Region
#Region " GetState "

        ''' <summary>
        ''' Builds a State from the current field values, passing ten Boolean flags in constructor
        ''' order: the line is new (no PurchaseOrderLineID); IsDelivered when StockTypeID matches 3,
        ''' otherwise False; the line exists; InBondDelivery, IsCancelled, IsConfirmed and IsPending
        ''' each matching True; no product selected or the product's HASSUPPLIERPRICE False;
        ''' StockTypeID matching 4; StockTypeID matching 1. Example: a saved line with StockTypeID 3
        ''' and IsDelivered True gives False, True, True for the first three flags.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                ' OrElse in the eighth flag stops SelectedDataRow from being read when no product
                ' is selected.
                Return New State(
                    (Nothing Is .PurchaseOrderLineID),
                    If(ExactMatch(.StockTypeID, 3), .IsDelivered, False).Value,
                    (.PurchaseOrderLineID IsNot Nothing),
                    ExactMatch(.InBondDelivery, True),
                    ExactMatch(.IsCancelled, True),
                    ExactMatch(.IsConfirmed, True),
                    ExactMatch(.IsPending, True),
                    Not .ProductIDComboBox.SelectedValue.HasValue OrElse ExactMatch(.ProductIDComboBox.SelectedDataRow.Field(Of Boolean)(Product_SimpleList.Fields.HASSUPPLIERPRICE), False),
                    ExactMatch(.StockTypeID, 4),
                    ExactMatch(.StockTypeID, 1))

            End With

        End Function

#End Region
#Region " RefreshState "

        ''' <summary>
        ''' Recomputes CurrentState and rewrites the state layer of every state-driven control in
        ''' three passes: reset each to its default, set View for every rule that matches, then
        ''' apply. Several rules may target one control and any single match makes it View; nothing
        ''' here raises a level, so resetting first is what lets a control regain its normal level
        ''' once the state that locked it no longer holds. The modal and dependency layers are left
        ''' to Main_RefreshControlPermissions and the combo box handlers.
        ''' </summary>
        Sub RefreshState()
            Try

                With _cfg.Fields

                    'Populate CurrentState
                    _currentState = GetState()

                    'Reset Permissions & Security & Validation based on current state

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .BatchPriceTextBox.ControlPermissions.ResetState()
                    .BatchQtyTextBox.ControlPermissions.ResetState()
                    .BatchSizeTextBox.ControlPermissions.ResetState()
                    .DeliveryRotationNoTextBox.ControlPermissions.ResetState()
                    .ExtraQtyTextBox.ControlPermissions.ResetState()
                    .ItemQtyTextBox.ControlPermissions.ResetState()
                    .NotesTextBox.ControlPermissions.ResetState()
                    .ProductIDComboBox.ControlPermissions.ResetState()
                    .SupplierQuoteIDComboBox.ControlPermissions.ResetState()

                    'Configure Permissions & Security & Validation based on current state

                    If _currentState.IsCancelled Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    ' Example: a confirmed, not cancelled line sets the batch price, batch
                    ' quantity, batch size, extra quantity, item quantity, product and
                    ' supplier-quote controls to View, while delivery rotation number, notes, Save
                    ' and Delete keep their reset level.
                    If _currentState.IsConfirmed Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .BatchSizeTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .BatchSizeTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .BatchSizeTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    ' DeliveryRotationNoTextBox follows different rules from the quantity fields:
                    ' confirmed or pending alone does not lock it, but BondedAndIsDelivered,
                    ' InBondDelivery, IsCancelled, StockTypeID_DutyOnly or StockTypeID_DutyPaid
                    ' does.
                    If _currentState.BondedAndIsDelivered Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.InBondDelivery Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.StockTypeID_DutyOnly Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.StockTypeID_DutyPaid Then .DeliveryRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .ExtraQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .ExtraQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .ExtraQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.View
                    ' The product combo box is locked by the state's Edit flag as well as by the
                    ' cancelled, confirmed and pending rules.
                    If _currentState.Edit Then .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsCancelled Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsConfirmed Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.IsPending Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    ' The supplier-quote combo box is also locked when the product has no supplier
                    ' price or StockTypeID_DutyOnly is set, on top of the cancelled, confirmed and
                    ' pending rules.
                    If _currentState.ProductID_HasNoSupplierPrice Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                    If _currentState.StockTypeID_DutyOnly Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                    ' Only a cancelled line changes Save and Delete here, and only in their state
                    ' layer; Main_RefreshControlPermissions sets their modal layer separately.
                    If _currentState.IsCancelled Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.View
                    End If

                    ' Each control is applied once, after every rule has been set, so it reflects
                    ' the combined result of all matching rules.
                    .BatchPriceTextBox.ControlPermissions.ApplyPermissionType()
                    .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                    .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
                    .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                    .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
                    .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                    .NotesTextBox.ControlPermissions.ApplyPermissionType()
                    .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()


                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ErrorTypeCode.UnExpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

#Region " Save "

        ''' <summary>
        ''' Runs the save pipeline in a fixed order and stops at the first failing step: permission
        ''' check, the binder's Main_PreSave, the custom Main_PreSave, then the binder's Main_Save.
        ''' After a successful save the screen either sets DialogResult OK or re-initialises on the
        ''' same record, according to IsCloseOnSave and IsResetOnSave; the custom Main_PostSave then
        ''' runs whether or not the save succeeded, and a reset refresh follows when IsResetOnSave
        ''' is set. Only the two custom-method calls are wrapped in Try blocks here.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim success As Boolean = True
            Dim doPostSave As Boolean = True
            Dim validated As Boolean = False

            With _cfg.Fields

                'Check Permissions
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then Exit Sub

                'Do Pre Save. If returns false then exit
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                'CustomeMethod Main_PreSave
                Try
                    ' An unsuccessful custom pre-save result cancels the save, showing its message
                    ' if it has one; an exception from it is logged through
                    ' LogCustomMethodException and also cancels the save without closing the
                    ' screen.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                'Save Data to DB
                success = _cfg.DataBinder.Main_Save()
                If success Then validated = True

                'Post save actions assuming save was success and script is marked for post save actions
                If success And doPostSave Then

                    ' IsCloseOnSave takes precedence here: when it is set the stay-in-screen
                    ' branch is skipped, though the reset block further down checks IsResetOnSave
                    ' on its own.
                    If _cfg.IsCloseOnSave Then

                        'Flag to close and exit
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                    ElseIf Not _cfg.IsResetOnSave Then

                        'Stay in screen if ResetOnSave is set to false
                        _cfg.IsInitialised = False
                        ' Copying the line ID into SpawnParameters before Refresh makes the
                        ' re-initialised screen open the saved record; for a new line the value
                        ' copied is whatever PurchaseOrderLineID holds after Main_Save.
                        _cfg.SpawnParameters.PurchaseOrderLineID = .PurchaseOrderLineID
                        _cfg.Refresh()

                    End If

                End If

                'CustomeMethod Main_PostSave
                Try
                    ' Post-save receives the success flag, so it also runs after a failed save; an
                    ' exception from it is logged and ends the method before the reset refresh.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, success)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                'Reset on print
                If success And doPostSave AndAlso _cfg.IsResetOnSave Then

                    ' This reset refresh does not set SpawnParameters.PurchaseOrderLineID, unlike
                    ' the stay-in-screen branch above.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()

                End If

            End With

        End Sub

#End Region

#Region " Cancel "

        ''' <summary>
        ''' Sets DialogResult to Cancel straight away, without checking the dirty flag or asking for
        ''' confirmation; nothing is passed to the data binder.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                'Flag to close and exit
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

            End With

        End Sub

#End Region

#Region " Delete "

        ''' <summary>
        ''' Asks for confirmation, then deletes through the data binder. On success it sets
        ''' DialogResult OK first and then runs PostDelete through _cfg.BusinessLogic; a No answer
        ''' or a failed delete leaves DialogResult untouched.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then

                    Dim deleteOK As Boolean = False

                    'Do Delete
                    deleteOK = _cfg.DataBinder.Delete()

                    'Flag to close and exit
                    If deleteOK Then _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                    'Post Delete
                    If deleteOK Then
                        _cfg.BusinessLogic.PostDelete()
                    End If

                End If

            End With

        End Sub

#End Region

#Region " Post Delete "

        ''' <summary>
        ''' Runs the PurchaseOrder_CalcTotals procedure for the parent order after a line is
        ''' deleted, using the PurchaseOrderID still held in the fields. Returns False without
        ''' calling the procedure when there is no order ID, False after reporting when the
        ''' procedure fails, and True otherwise.
        ''' </summary>
        Friend Function PostDelete() As Boolean

            With _cfg.Fields

                'Check keyfields
                If Not .PurchaseOrderID.HasValue Then
                    MessageBoxHelper.ShowOK("Post Delete Field PurchaseOrderID is NULL", False)
                    Return False
                End If

                Dim success As Boolean = True

                Dim procResult As ProcResult
                procResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID, Nothing)

                If Not procResult.Success Then
                    success = False
                    ' Only non-validation failures are logged as errors; the user message is shown
                    ' for every failure, validation or not.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If


                Return success

            End With

        End Function


#End Region

    End Class

End Namespace
