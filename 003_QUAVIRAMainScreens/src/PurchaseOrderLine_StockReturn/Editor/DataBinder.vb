' Moves purchase order line data between the database and the return dialog's fields, and submits
' the return. RefreshControls, called from Configuration.Refresh, loads the line by ID through
' LoadScreenData into SCREENDATA.CacheItem. It then copies the line's columns into fields and
' controls, and fills the return location combo from the line's delivery location. Main_PreSave
' checks the entered return quantity, and Main_Save runs the stock return procedure with the field
' values. IsDirty is cleared after a successful load or save.
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine_StockReturn.Editor
    Public Class DataBinder
        'StateObjects may be reset after a refresh so don't put anything in here that needs to persist across more than one refresh
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh to decide whether the controls must be reloaded.
        ''' </summary>
        Property IsDirty As Boolean = False

        Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        ''' <summary>
        ''' Throws ScreenDataException when the lookup fails or does not return a single row, and
        ''' Configuration.Refresh turns that into an abort-and-close. Without a line ID, the cache
        ''' is cleared instead.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .PurchaseOrderLineID.HasValue Then
                    Dim cacheItem = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed for the whole load so that handlers do not fire on each
                ' assignment. The Finally block restores them even when an exception escapes.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first load, before ShowScreen marks the screen initialised, clears
                ' every field and takes PurchaseOrderLineID from the spawn parameters. Later
                ' reloads keep the current ID, which Main_Save may have replaced.
                If Not _cfg.IsInitialised Then

                    'Retrieval Fields (from SpawnParameters, set to Nothing for initial Values - these are set by CacheItem)
                    'Spawned Values
                    .DeliveryLocationID = Nothing
                    .ProductID = Nothing
                    .PurchaseOrderID = Nothing
                    .PurchaseOrderLineID = Nothing
                    .StockTypeID = Nothing
                    'Value Fields (Text and Combos)
                    .DeliveryQtyTextBox.Value = Nothing
                    .ItemQtyTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .ProductFullNameTextBox.Value = Nothing
                    .PurchaseOrderNoTextTextBox.Value = Nothing
                    .ReturnQtyTextBox.Value = Nothing
                    .SupplierNameTextBox.Value = Nothing
                    .RotationNoTextBox.Value = Nothing
                    .ReturnStockLocationIDComboBox.SelectedValue = Nothing

                    'Retrieve field values (when spawned with values)
                    .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID
                End If

                Me.LoadScreenData()

                ' Stops before reading the cache once an abort-and-close has been requested.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each copy is guarded by PurchaseOrderLineID because CacheItem is Nothing when no
                ' ID was given.
                If .PurchaseOrderLineID.HasValue Then .DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYLOCATIONID)
                If .PurchaseOrderLineID.HasValue Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTID)
                If .PurchaseOrderLineID.HasValue Then .PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERID)
                If .PurchaseOrderLineID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTYPEID)

                If .PurchaseOrderLineID.HasValue Then .DeliveryQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYQTY)
                If .PurchaseOrderLineID.HasValue Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMQTY)
                If .PurchaseOrderLineID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.NOTES)
                If .PurchaseOrderLineID.HasValue Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTFULLNAME)
                If .PurchaseOrderLineID.HasValue Then .PurchaseOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERNOTEXT)
                ' The return quantity starts at the delivered quantity, so by default the whole
                ' delivery is returned. RotationNoTextBox is not loaded here and keeps whatever
                ' value it has.
                If .PurchaseOrderLineID.HasValue Then .ReturnQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYQTY)
                If .PurchaseOrderLineID.HasValue Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERNAME)

                ' The return location combo is offered only when the line has a delivery location,
                ' and its items are the stock locations fetched for that location. Otherwise its
                ' permission dependency excludes it.
                If .DeliveryLocationID.HasValue Then
                    .ReturnStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Include
                    SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(, .DeliveryLocationID)
                    If Not SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM)
                    .ReturnStockLocationIDComboBox.Initialize(SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .ReturnStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Exclude
                End If
                ' Set after the combo's items are loaded, so the default delivery stock location
                ' can match one of them.
                If .PurchaseOrderLineID.HasValue Then .ReturnStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DEFAULTDELIVERYSTOCKLOCATIONID)

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' This line is not reached when an exception escapes, so IsDirty then keeps its
                ' previous value.
                Me.IsDirty = False
            End With
        End Sub

        Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' An empty value or any value at or above the minimum passes. For example, with MinValue 1
        ''' and an entry of 0, the message "* Return Item Qty is less than the minimum value (1)" is
        ''' shown and the function returns False. All messages appear in one box, one per line.
        ''' </summary>
        Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim messageList As New List(Of String)

                If .ReturnQtyTextBox.Value IsNot Nothing AndAlso .ReturnQtyTextBox.Value < .ReturnQtyTextBox.MinValue Then messageList.Add(String.Format("* Return Item Qty is less than the minimum value ({0})", .ReturnQtyTextBox.MinValue))

                If messageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, messageList))

                Return (messageList.Count = 0)
            End With
        End Function

        ''' <summary>
        ''' On success, the procedure's return value becomes PurchaseOrderLineID and IsDirty is
        ''' cleared. On failure, non-validation errors are logged and the user message is shown. The
        ''' row-version flag is copied to the configuration in both cases.
        ''' </summary>
        Function Main_Save() As Boolean
            With _cfg.Fields
                Dim procResult = RENNONOR.DataLayer.Movement_PurchaseStockReturn.Execute(.NotesTextBox.Value, .PurchaseOrderLineID, .ReturnQtyTextBox.Value, .ReturnStockLocationIDComboBox.SelectedValue, .RotationNoTextBox.Value)
                If procResult.Success Then
                    .PurchaseOrderLineID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                End If
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function
    End Class
End Namespace
