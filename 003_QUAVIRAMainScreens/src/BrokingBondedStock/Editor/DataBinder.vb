' Binds one broking bonded stock record to an editor's controls. RefreshControls first loads the
' record into the shared SCREENDATA cache through LoadScreenData when an ID is present, then fills
' each field from the cached row, or from spawn parameters for a new record, rebuilds the location
' and product lists and resolves the client's display name. Main_PreSave checks the numeric boxes
' against their minimums, and Main_Save then sends every field to the data layer in one call and
' keeps the returned ID. Delete removes the record by its current ID. All state is read and
' written through the configuration's Fields, and WFSV.IsSuppressEvents is held true for the whole
' refresh.
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace BrokingBondedStock.Editor
    Public Class DataBinder
        ''' <summary>
        ''' Shared configuration: Fields (the controls and ID values), SpawnParameters,
        ''' CustomMethods and status flags such as IsInitialised and IsAbortAndClose; every method
        ''' here works through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only this class sets IsDirty here, and only to False: at construction, after a completed
        ''' refresh and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region "Constructors"


        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region

#Region "LoadScreenData"
        ''' <summary>
        ''' With an ID set, the fetch must succeed and return exactly one row. A failed call throws
        ''' ScreenDataException with (False, False), and a result that is not a single row throws
        ''' with (True, False). With no ID the cache item is cleared, so later reads never see a
        ''' previous record.
        ''' </summary>
        Private Sub LoadScreenData()
            Dim f = _cfg.Fields

            If f.BrokingBondedStockID IsNot Nothing Then
                Dim dataCacheItem = RENNONOR.DataLayer.BrokingBondedStock.Get(f.BrokingBondedStockID, Nothing, Nothing, Nothing)
                If Not dataCacheItem.Success Then
                    Throw New Structures.ScreenDataException(dataCacheItem, False, False)
                End If
                If Not dataCacheItem.IsSingleRow Then
                    Throw New Structures.ScreenDataException(dataCacheItem, True, False)
                End If
                SCREENDATA.CacheItem = dataCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

            f = Nothing
        End Sub
#End Region

        ''' <summary>
        ''' Order matters: fields are blanked and the spawn ID applied first, then the record is
        ''' loaded, then each field is filled, because every fill step reads the cache that
        ''' LoadScreenData has just set.
        ''' </summary>
        Public Sub RefreshControls()
            Dim f = _cfg.Fields

            ' Suppression is switched on before any control is touched, and the Finally block
            ' switches it off even if a data call throws partway through.
            WFSV.IsSuppressEvents = True
            Try

#Region "Clear if Not initialised"

            ' On first load every field is blanked and the ID is taken from the spawn parameters,
            ' so the screen either opens that existing record or starts empty for a new one.
            If Not _cfg.IsInitialised Then
                f.BrokingBondedStockID = Nothing
                f.SalesOrderLineID = Nothing
                f.BatchSizeTextBox.Value = Nothing
                f.ClientID = Nothing
                f.CommissionExcVATTextBox.Value = Nothing
                f.ItemPriceExcVATTextBox.Value = Nothing
                f.ItemQtyTextBox.Value = Nothing
                f.LocationIDComboBox.SelectedValue = Nothing
                f.NotesTextBox.Value = Nothing
                f.ProductIDComboBox.SelectedValue = Nothing
                f.RotationNoTextBox.Value = Nothing
                f.SalesOrderLineNoTextTextBox.Value = Nothing
                'Spawn value
                f.BrokingBondedStockID = _cfg.SpawnParameters.BrokingBondedStockID
            End If
#End Region

            ' This must follow the spawn ID assignment above and come before any GetSingleValue
            ' call below.
            LoadScreenData()

            ' When the abort flag is set, no control is populated and IsDirty keeps its current
            ' value.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
            Else

#Region "Update SalesOrderLineID field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    ' In edit mode each field is read from the single cached row. This is safe
                    ' only because LoadScreenData has already rejected any result that is not
                    ' exactly one row.
                    f.SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.BrokingBondedStock.Fields.SALESORDERLINEID, True)
                End If

#End Region

#Region "Update BatchSize field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.BatchSizeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.BrokingBondedStock.Fields.BATCHSIZE, True)
                End If

#End Region

#Region "Update ClientID field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.BrokingBondedStock.Fields.CLIENTID, True)
                End If

                ' Spawn values apply only to a new record on its first load, so a refresh of an
                ' already initialised screen keeps what the user entered.
                If f.BrokingBondedStockID Is Nothing Then
                    'no field values
                    If Not _cfg.IsInitialised Then
                        '.. that are not already initialised
                        'spawn
                        f.ClientID = _cfg.SpawnParameters.ClientID
                    End If
                End If

                ' For a new record that has a client, the custom clear-dependencies method runs
                ' with the client selector as its source. Any message it returns is shown, but the
                ' refresh still carries on.
                If f.BrokingBondedStockID Is Nothing Then
                    If f.ClientID IsNot Nothing Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineID_ClearDependencies(f.ClientIDSelector, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    End If
                End If

#End Region

#Region "Update ClientIDSelector display value"
                ' Called only after ClientID has reached its final value for this refresh, so the
                ' selector shows the name for that ID.
                ClientIDSelector_SetDisplayValue()
#End Region

#Region "Update CommissionExcVAT field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.CommissionExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.BrokingBondedStock.Fields.COMMISSIONEXCVAT, True)
                End If

#End Region


#Region "Update ItemPriceExcVAT field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.ItemPriceExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.BrokingBondedStock.Fields.ITEMPRICEEXCVAT, True)
                End If

#End Region

#Region "Update ItemQty field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.BrokingBondedStock.Fields.ITEMQTY, True)
                End If

#End Region

#Region "Update LocationIDComboBox combo box"

                'populate
                ' with full current list supplied appropriately from the complete dataset filtered on any governing fields

                SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(f.BrokingBondedStockID Is Nothing, True, False, False, False, False, False, False)
                ' The list is fetched again on every refresh. Its first argument is True for a new
                ' record and False when editing an existing one.
                If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
                End If
                ' The list is bound here, before any SelectedValue is assigned below, with
                ' LOCATIONID as the value and LOCATIONNAME as the display text.
                f.LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Silos.Location_SimpleList.Fields.LOCATIONID, Silos.Location_SimpleList.Fields.LOCATIONNAME)

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.BrokingBondedStock.Fields.LOCATIONID, True)
                End If

                If f.BrokingBondedStockID Is Nothing Then
                    'no field values
                    If Not _cfg.IsInitialised Then
                        '.. that are not already initialised
                        'spawn
                        f.LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                    End If
                End If

                ' Same pattern as for the client: a new record with a location chosen runs
                ' clear-dependencies with the location combo box as its source.
                If f.BrokingBondedStockID Is Nothing Then
                    If f.LocationIDComboBox.SelectedValue IsNot Nothing Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineID_ClearDependencies(f.LocationIDComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    End If
                End If

#End Region

#Region "Update Notes field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.BrokingBondedStock.Fields.NOTES, True)
                End If

#End Region

#Region "Update ProductIDComboBox combo box"

                'populate
                ' with full current list supplied appropriately from the complete dataset filtered on any governing fields

                SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(f.BrokingBondedStockID Is Nothing, True, Nothing, Nothing)
                ' A failed product list fetch throws, just like the location list, and ends the
                ' refresh through the Finally block.
                If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
                End If
                f.ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.BrokingBondedStock.Fields.PRODUCTID, True)
                End If

                If f.BrokingBondedStockID Is Nothing Then
                    'no field values
                    If Not _cfg.IsInitialised Then
                        '.. that are not already initialised
                        'spawn
                        f.ProductIDComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                    End If
                End If

                If f.BrokingBondedStockID Is Nothing Then
                    ' A new record with a product chosen runs clear-dependencies with the product
                    ' combo box as its source, and shows any message it returns.
                    If f.ProductIDComboBox.SelectedValue IsNot Nothing Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineID_ClearDependencies(f.ProductIDComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    End If
                End If

#End Region

#Region "Update RotationNo field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.RotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.BrokingBondedStock.Fields.ROTATIONNO, True)
                End If

#End Region


#Region "Update SalesOrderLineNoTextText field(s) from any dependent fields"

                'populate
                ' dependent fields as appropriate

                If f.BrokingBondedStockID IsNot Nothing Then
                    f.SalesOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.BrokingBondedStock.Fields.SALESORDERLINENOTEXT, True)
                End If

#End Region

                ' After a completed fill the screen matches the stored record, or the spawn
                ' defaults for a new one, so it is marked clean.
                WFSV.IsSuppressEvents = False
                IsDirty = False

                f = Nothing
            End If
            Finally
                ' This runs on every exit path, including the abort branch and any exception
                ' thrown by a data call.
                WFSV.IsSuppressEvents = False
            End Try
        End Sub

        Public Sub SetControlInitialValues()


        End Sub

        ''' <summary>
        ''' Searches clients by the ClientID value, passed as the second search argument, and shows
        ''' the CLIENTNAME of the first row returned. A missing ID or an empty result clears the
        ''' display. A failed search throws ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()
            Dim f = _cfg.Fields

            With f
                If .ClientID IsNot Nothing Then

                    'search is integer
                    Dim searchValue = .ClientID
                    Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, searchValue, Nothing, False, False, False, False, Nothing)
                    If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
                    Dim dt As DataTable = searchResult.Data

                    If GeneralHelpers.IsNotEmpty(dt) Then
                        ' If the search returns several rows, only the first one is used.
                        .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Silos.Client_Search.Fields.CLIENTNAME).ToString
                    Else
                        .ClientIDSelector.Value = Nothing
                    End If

                Else
                    .ClientIDSelector.Value = Nothing
                End If
            End With

            f = Nothing
        End Sub

        ''' <summary>
        ''' Each of the four numeric boxes is checked only when it has a value, so blank fields
        ''' pass. The test is strictly less-than, so a value equal to the minimum passes. For
        ''' example, a case size of 0 with a minimum of 1 and a quantity of -2 with a minimum of 0
        ''' give two lines in one message box, and the method returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim f = _cfg.Fields
            Dim messages As New List(Of String)

            If f.BatchSizeTextBox.Value IsNot Nothing Then
                If f.BatchSizeTextBox.Value < f.BatchSizeTextBox.MinValue Then
                    messages.Add(String.Format("* Case Size is less than the minimum value ({0})", f.BatchSizeTextBox.MinValue))
                End If
            End If

            If f.CommissionExcVATTextBox.Value IsNot Nothing Then
                If f.CommissionExcVATTextBox.Value < f.CommissionExcVATTextBox.MinValue Then
                    messages.Add(String.Format("* Commission Exc VAT is less than the minimum value ({0})", f.CommissionExcVATTextBox.MinValue))
                End If
            End If

            If f.ItemPriceExcVATTextBox.Value IsNot Nothing Then
                If f.ItemPriceExcVATTextBox.Value < f.ItemPriceExcVATTextBox.MinValue Then
                    messages.Add(String.Format("* Selling Price Exc VAT is less than the minimum value ({0})", f.ItemPriceExcVATTextBox.MinValue))
                End If
            End If
            If f.ItemQtyTextBox.Value IsNot Nothing Then
                If f.ItemQtyTextBox.Value < f.ItemQtyTextBox.MinValue Then
                    messages.Add(String.Format("* Item Qty is less than the minimum value ({0})", f.ItemQtyTextBox.MinValue))
                End If
            End If

            If messages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
            End If
            Return messages.Count = 0
        End Function

        ''' <summary>
        ''' Sends every field in one call. On success the returned value becomes the ID, so later
        ''' saves and deletes use that record.
        ''' </summary>
        Public Function Main_Save() As Boolean
            Dim f = _cfg.Fields
            Dim result = RENNONOR.DataLayer.BrokingBondedStock.Save(f.BatchSizeTextBox.Value, f.BrokingBondedStockID, f.ClientID, f.CommissionExcVATTextBox.Value, f.ItemPriceExcVATTextBox.Value, f.ItemQtyTextBox.Value, f.LocationIDComboBox.SelectedValue, f.NotesTextBox.Value, f.ProductIDComboBox.SelectedValue, f.RotationNoTextBox.Value, f.SalesOrderLineID)

            If result.Success Then
                f.BrokingBondedStockID = result.ReturnValue
                IsDirty = False
            Else
                ' Only errors that are not validation errors are logged, with a path and the
                ' method name. The user message is shown in both cases.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\BrokingBondedStock\BrokingBondedStock.Editor\DataBinder.vb", "Main_Save")
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' This flag is copied from the result whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End Function

        ''' <summary>
        ''' Deletes by the current ID. Failures are logged and shown the same way as in Main_Save.
        ''' Fields and IsDirty stay unchanged, and only the success flag is returned.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim r As QUAVIRA.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.BrokingBondedStock.Delete(_cfg.Fields.BrokingBondedStockID)
            If Not r.Success Then
                If r.IsNotValidation Then
                    MainForm.LogScreenProcResultError(r, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\BrokingBondedStock\BrokingBondedStock.Editor\DataBinder.vb", "Delete")
                End If
                MessageBoxHelper.ShowOK(r.UserErrorMessage(Nothing, Nothing), False)
                Return False
            Else
                Return True
            End If
        End Function

    End Class
End Namespace
