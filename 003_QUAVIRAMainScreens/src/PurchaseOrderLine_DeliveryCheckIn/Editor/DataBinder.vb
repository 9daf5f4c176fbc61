' Loads one purchase order line through the data layer, copies its columns into the screen's field
' holders and controls, checks the entered quantities, and posts a purchase stock delivery
' movement on save. RefreshControls drives loading: on the first run it clears every field and
' takes the line ID from the spawn parameters, then LoadScreenData caches the fetched row in
' SCREENDATA.CacheItem and each value is read back out of that cache. Main_PreSave reports
' quantities below their minimum, and Main_Save sends the fields to
' Movement_PurchaseStockDelivery. All methods share _cfg.Fields, the SCREENDATA cache and the
' IsDirty flag.
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor

    Public Class DataBinder

#Region " Construction / Destruction "

        ''' <summary>
        ''' Source of the Fields, SpawnParameters and the IsInitialised, IsAbortAndClose and
        ''' HasRowVersionValidation flags that every method here reads or writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region

#Region " Functions "

        ''' <summary>
        ''' Fetches the line by ID and throws ScreenDataException when the call fails or returns
        ''' anything other than exactly one row; the second argument is True only in the row-count
        ''' case. With no ID the cache is set to Nothing, which is harmless because RefreshControls
        ''' reads the cache only when an ID is present.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                If .PurchaseOrderLineID.HasValue Then

                    Dim getPurchaseOrderLine = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)

                    If Not getPurchaseOrderLine.Success Then
                        Throw New ScreenDataException(getPurchaseOrderLine, False, False)
                    ElseIf Not getPurchaseOrderLine.IsSingleRow Then
                        Throw New ScreenDataException(getPurchaseOrderLine, True, False)
                    End If

                    ' The whole result is kept so RefreshControls can pull each column from it
                    ' without a further query.
                    SCREENDATA.CacheItem = getPurchaseOrderLine

                Else

                    SCREENDATA.CacheItem = Nothing

                End If

            End With
        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Events are suppressed so change handlers do not fire while values are assigned
                ' in code; the Finally block turns them back on even if a load throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first refresh resets everything. Later refreshes reload the cached
                ' columns but leave the faulty, non-delivery and reject quantities as the user
                ' entered them.
                If Not _cfg.IsInitialised Then

                    'Set default value for top level fields that we always want to set afresh

                    .DefaultDeliveryStockLocationID = Nothing
                    .DeliveryLocationID = Nothing
                    .InBondDelivery = False
                    .IsDutyPaid = False
                    .ProductID = Nothing
                    .PurchaseOrderID = Nothing
                    .PurchaseOrderLineID = Nothing
                    .PurchaseOrderNo = Nothing
                    .StockTargetID = Nothing
                    .StockTargetMaxQty = Nothing
                    .StockTargetMinQty = Nothing
                    .StockTargetRowVersionID = Nothing
                    .StockTypeID = Nothing
                    .SupplierID = Nothing
                    .DeliveryFromDate = Nothing
                    .DeliveryToDate = Nothing
                    .DeliveryQtyTextBox.Value = Nothing
                    .DeliveryRotationNoTextBox.Value = Nothing
                    .ItemQtyTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .OutstandingQtyTextBox.Value = Nothing
                    .ProductFullNameTextBox.Value = Nothing
                    .PurchaseOrderLineNoTextTextBox.Value = Nothing
                    .SupplierNameTextBox.Value = Nothing
                    .FaultyQtyTextBox.Value = Nothing
                    .NonDeliveryQtyTextBox.Value = Nothing
                    .RejectQtyTextBox.Value = Nothing
                    .DeliveryStockLocationIDComboBox.SelectedValue = Nothing

                    ' The ID is seeded after the reset so that LoadScreenData below fetches the
                    ' requested line. On later refreshes it keeps its current value, such as the
                    ' one Main_Save writes back.
                    .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

                End If

                LoadScreenData()

                ' When the configuration asks to abort and close, the method leaves before any
                ' control is filled; the Finally block still runs on Exit Sub.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each column is copied only when a line ID exists. Otherwise the field keeps its
                ' reset value on the first load or its previous value on a refresh.
                ' DeliveryFromDate and DeliveryToDate are never read from the cache, so after the
                ' first reset they stay Nothing.
                If .PurchaseOrderLineID.HasValue Then .DefaultDeliveryStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DEFAULTDELIVERYSTOCKLOCATIONID, True)
                If .PurchaseOrderLineID.HasValue Then .DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYLOCATIONID, True)
                If .PurchaseOrderLineID.HasValue Then .InBondDelivery = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.INBONDDELIVERY, True)
                If .PurchaseOrderLineID.HasValue Then .IsDutyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ISDUTYPAID, True)
                If .PurchaseOrderLineID.HasValue Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTID, True)
                If .PurchaseOrderLineID.HasValue Then .PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERID, True)
                If .PurchaseOrderLineID.HasValue Then .PurchaseOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERNO, True)
                If .PurchaseOrderLineID.HasValue Then .StockTargetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTARGETID, True)
                If .PurchaseOrderLineID.HasValue Then .StockTargetMaxQty = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTARGETMAXQTY, True)
                If .PurchaseOrderLineID.HasValue Then .StockTargetMinQty = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTARGETMINQTY, True)
                If .PurchaseOrderLineID.HasValue Then .StockTargetRowVersionID = SCREENDATA.CacheItem.GetSingleValue(Of Long?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTARGETROWVERSIONID, True)
                If .PurchaseOrderLineID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTYPEID, True)
                If .PurchaseOrderLineID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERID, True)
                ' The delivery quantity is pre-filled from OUTSTANDINGQTY, which proposes
                ' delivering the whole balance. For example, 12 outstanding shows 12 here and also
                ' 12 in the outstanding box below.
                If .PurchaseOrderLineID.HasValue Then .DeliveryQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.OUTSTANDINGQTY, True)
                If .PurchaseOrderLineID.HasValue Then .DeliveryRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYROTATIONNO, True)
                If .PurchaseOrderLineID.HasValue Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMQTY, True)
                If .PurchaseOrderLineID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.NOTES, True)
                If .PurchaseOrderLineID.HasValue Then .OutstandingQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.OUTSTANDINGQTY, True)
                If .PurchaseOrderLineID.HasValue Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTFULLNAME, True)
                If .PurchaseOrderLineID.HasValue Then .PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERLINENOTEXT, True)
                If .PurchaseOrderLineID.HasValue Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERNAME, True)
                ' The paired lines together set the faulty, non-delivery and reject quantities to
                ' 0 on the first load, with or without a line ID, and never on a later refresh.
                If .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .FaultyQtyTextBox.Value = 0
                If Not .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .FaultyQtyTextBox.Value = 0
                If .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .NonDeliveryQtyTextBox.Value = 0
                If Not .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .NonDeliveryQtyTextBox.Value = 0
                If .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .RejectQtyTextBox.Value = 0
                If Not .PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then .RejectQtyTextBox.Value = 0

                'DeliveryStockLocationIDComboBox

                If .DeliveryLocationID.HasValue Then
                    ' A known delivery location enables the combo and fills it with stock
                    ' locations for that location. Without one, the combo is read-only and is not
                    ' repopulated.
                    .DeliveryStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                    SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .DeliveryLocationID)
                    ' A failed lookup throws, but unlike the line fetch an empty list is accepted.
                    If Not SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM, False, False)
                    .DeliveryStockLocationIDComboBox.Initialize(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .DeliveryStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' The default stock location is selected only after Initialize has loaded the
                ' items, so the value can match an entry.
                If .PurchaseOrderLineID.HasValue Then .DeliveryStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DEFAULTDELIVERYSTOCKLOCATIONID, True)

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' The controls now mirror the loaded data. This line is outside the Try, so it is
                ' skipped when loading throws.
                IsDirty = False

            End With
        End Sub

#End Region

#Region " Events "

        Public Sub SetControlInitialValues()

            With _cfg.Fields

            End With

        End Sub

        ''' <summary>
        ''' Every quantity that has a value and is below its control's MinValue adds one line, and
        ''' all lines appear in a single message box. True is returned only when nothing was added.
        ''' For example, faulty -1 with MinValue 0 gives "* Faulty Item Qty is less than the minimum
        ''' value (0)" and a False result.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim userMessages As New List(Of String)

                ' A null quantity is skipped here, so an empty box passes this check.
                If .DeliveryQtyTextBox.Value IsNot Nothing AndAlso .DeliveryQtyTextBox.Value < .DeliveryQtyTextBox.MinValue Then userMessages.Add(String.Format("* Delivered Item Qty is less than the minimum value ({0})", .DeliveryQtyTextBox.MinValue))
                If .FaultyQtyTextBox.Value IsNot Nothing AndAlso .FaultyQtyTextBox.Value < .FaultyQtyTextBox.MinValue Then userMessages.Add(String.Format("* Faulty Item Qty is less than the minimum value ({0})", .FaultyQtyTextBox.MinValue))
                If .NonDeliveryQtyTextBox.Value IsNot Nothing AndAlso .NonDeliveryQtyTextBox.Value < .NonDeliveryQtyTextBox.MinValue Then userMessages.Add(String.Format("* Non-delivered Item Qty is less than the minimum value ({0})", .NonDeliveryQtyTextBox.MinValue))
                If .RejectQtyTextBox.Value IsNot Nothing AndAlso .RejectQtyTextBox.Value < .RejectQtyTextBox.MinValue Then userMessages.Add(String.Format("* Rejected Item Qty is less than the minimum value ({0})", .RejectQtyTextBox.MinValue))

                If userMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, userMessages), False)

                Return (userMessages.Count = 0)

            End With

        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Main_Save does not repeat the minimum checks; it passes the current fields and
                ' control values straight to the procedure.
                Dim procResult = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(.DeliveryFromDate, .DeliveryLocationID, .DeliveryQtyTextBox.Value, .DeliveryRotationNoTextBox.Value, .DeliveryStockLocationIDComboBox.SelectedValue, .DeliveryToDate, .FaultyQtyTextBox.Value, .NonDeliveryQtyTextBox.Value, .NotesTextBox.Value, .PurchaseOrderID, .PurchaseOrderLineID, .PurchaseOrderNo, .RejectQtyTextBox.Value, .SupplierID)

                If procResult.Success Then
                    ' On success the procedure's return value replaces the line ID, which the next
                    ' RefreshControls uses to reload.
                    .PurchaseOrderLineID = procResult.ReturnValue
                    IsDirty = False
                ElseIf procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_DeliveryCheckIn\PurchaseOrderLine_DeliveryCheckIn.Editor\DataBinder.vb", "Main_Save")
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                Else
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' The row-version flag is copied whether or not the save succeeded, so the caller
                ' can see that result on either path.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success

            End With
        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' We indicate here if the databinder is dirty pending save. It's the responsibility of the Screen logic
        ''' to set this at the appropriate points (e.g. we start off not dirty, but after executing a proc or saving
        ''' we set this to true and at the end of the save we should set this to False again. Basically it's saying
        ''' the data this databinder is holding is potentially different from what's in the DB.) Ideally for procs should
        ''' be set IF the proc itself SUCCEEDS.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

    End Class

End Namespace
