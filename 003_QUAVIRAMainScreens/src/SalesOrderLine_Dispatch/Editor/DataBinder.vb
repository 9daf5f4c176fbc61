' Moves data between one sales order line and the dialog's controls, and submits the dispatch.
' RefreshControls, called from Configuration.Refresh, fetches the line into SCREENDATA.CacheItem
' through LoadScreenData. It then copies the line's IDs into Fields and its values into the text
' boxes, and fills the stock location combo from a second lookup. Main_PreSave checks the dispatch
' quantity, and Main_Save passes the screen values to the stock dispatch call. IsDirty is cleared
' after each completed load and each successful save.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Namespace SalesOrderLine_Dispatch.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub
        ''' <summary>
        ''' Fetches the line by ID, passed as the second argument of Get. A failed lookup, or any
        ''' result other than a single row, throws ScreenDataException, which the callers in
        ''' Configuration turn into an abort. With no ID the cache item is cleared.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .SalesOrderLineID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(, .SalesOrderLineID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
        ''' <summary>
        ''' Events stay suppressed for the whole load and are re-enabled in Finally even when a
        ''' lookup throws; IsDirty is reset only when the load completes.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                Try
                ' First load only: clears every ID and control, then takes the line ID from
                ' SpawnParameters. Later refreshes keep the current ID, which Main_Save may have
                ' replaced.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .DispatchLocationID = Nothing
                    .SalesOrderID = Nothing
                    .SalesOrderLineID = Nothing
                    .IsSaleProcess = New Boolean?(False)
                    .ClientNameTextBox.Value = Nothing
                    .DispatchQtyTextBox.Value = Nothing
                    .ItemQtyTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .OutstandingQtyTextBox.Value = Nothing
                    .ProductFullNameTextBox.Value = Nothing
                    .SalesOrderNoTextBox.Value = Nothing
                    .DefaultDispatchStockLocationIDComboBox.SelectedValue = Nothing
                    .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
                End If
                LoadScreenData()
                ' Stops before reading the cache item when an abort is already pending.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If
                ' Each copy is guarded by the line ID because CacheItem is Nothing when no ID was
                ' given.
                If .SalesOrderLineID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.CLIENTID)
                If .SalesOrderLineID IsNot Nothing Then .DispatchLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.DISPATCHLOCATIONID)
                If .SalesOrderLineID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.SALESORDERID)
                ' IsSaleProcess ends up False on the first load whatever the ID, and keeps its
                ' value on later refreshes; Main_Save reads its Value, so it has to be set.
                If Not (.SalesOrderLineID Is Nothing) Then
                    If Not _cfg.IsInitialised Then
                        .IsSaleProcess = New Boolean?(False)
                    End If
                ElseIf Not _cfg.IsInitialised Then
                    .IsSaleProcess = New Boolean?(False)
                End If
                If .SalesOrderLineID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.CLIENTNAME)
                ' The dispatch quantity starts at the outstanding quantity, so confirming it
                ' unchanged dispatches everything still owed; a line of 10 with 4 outstanding
                ' shows 4 in both boxes.
                If .SalesOrderLineID IsNot Nothing Then .DispatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.OUTSTANDINGQTY)
                If .SalesOrderLineID IsNot Nothing Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.ITEMQTY)
                If .SalesOrderLineID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.NOTES)
                If .SalesOrderLineID IsNot Nothing Then .OutstandingQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.OUTSTANDINGQTY)
                If .SalesOrderLineID IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.PRODUCTFULLNAME)
                If .SalesOrderLineID IsNot Nothing Then .SalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.SALESORDERNO)
                ' With a dispatch location, the combo becomes read-only and its list is built from
                ' the StockLocation lookup for that location, keyed by STOCKLOCATIONID and showing
                ' STOCKLOCATIONNAME; without one, the combo is hidden and no list is loaded.
                If .DispatchLocationID IsNot Nothing Then
                    .DefaultDispatchStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(.DispatchLocationID)
                    If Not SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM)
                    End If
                    .DefaultDispatchStockLocationIDComboBox.Initialize(SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .DefaultDispatchStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If
                ' Set after Initialize so that the list exists when the saved default stock
                ' location is selected.
                If .SalesOrderLineID IsNot Nothing Then .DefaultDispatchStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.DEFAULTDISPATCHSTOCKLOCATIONID)
                Finally
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With
        End Sub
        ''' <summary>
        ''' Has no body; ShowScreen calls it after the first Refresh.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Applies a single rule: a non-empty quantity below the box's MinValue fails, and an empty
        ''' one passes. If MinValue were 1 and 0 was entered, the message would read "* Dispatched
        ''' Item Qty is less than the minimum value (1)" and False would be returned.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errors As New List(Of String)
                If .DispatchQtyTextBox.Value IsNot Nothing AndAlso .DispatchQtyTextBox.Value < .DispatchQtyTextBox.MinValue Then
                    errors.Add($"* Dispatched Item Qty is less than the minimum value ({ .DispatchQtyTextBox.MinValue})")
                End If
                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
                End If
                Return errors.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Sends the quantity, selected stock location, IsSaleProcess, notes and the order and line
        ''' IDs in one call. On success the line ID is replaced with the returned value and IsDirty
        ''' is cleared. On failure only non-validation errors are logged, but the user message is
        ''' always shown. HasRowVersionValidation is copied to the configuration either way.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result = RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(.DispatchQtyTextBox.Value, .DefaultDispatchStockLocationIDComboBox.SelectedValue, .IsSaleProcess.Value, .NotesTextBox.Value, .SalesOrderID, .SalesOrderLineID)
                If result.Success Then
                    .SalesOrderLineID = result.ReturnValue
                    IsDirty = False
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class
End Namespace
