' Moves supplier price data between the data layer and the editor's controls. RefreshControls
' loads the record through LoadScreenData into SCREENDATA, fills the stock type, supplier and
' supplier quote combo lists, and copies stored values into the controls with screen events
' suppressed; Main_PreSave checks minimum values, Main_Save writes the record back and Delete
' removes it. A SupplierPriceID in Fields marks an existing record, and without one the editor
' starts a new price for the product from the spawn parameters. IsDirty is reset after a full
' reload and after a successful save, and Configuration.Refresh reads it to decide whether to
' reload.
Imports QUAVIRA.Main.Screens.SupplierPrice.Editor.Fields
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.UI
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework

Namespace SupplierPrice.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

#Region " Initialisation "
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the record by SupplierPriceID; a failed fetch or a result that is not a single
        ''' row raises ScreenDataException, which Configuration.Refresh turns into an abort, while a
        ''' missing ID leaves the cache empty for a new record.
        ''' </summary>
        Private Sub LoadScreenData()
            Dim f As Fields = _cfg.Fields

            If f.SupplierPriceID.HasValue Then
                Dim ci As CacheItem = RENNONOR.DataLayer.SupplierPrice.Get(f.SupplierPriceID)
                If ci.Success Then
                    If ci.IsSingleRow Then
                        'Refresh Screen Data
                        SCREENDATA.CacheItem = ci
                    Else
                        Throw New ScreenDataException(ci, True, False)
                    End If
                Else
                    Throw New ScreenDataException(ci, False, False)
                End If
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Events stay suppressed for the whole load so the handlers Controller attached do not run
        ''' while values are assigned; the Finally restores them even when a data layer call throws.
        ''' </summary>
        Public Sub RefreshControls()
            Dim f As Fields = _cfg.Fields

            ' Suppress the Screen Events
            WFSV.IsSuppressEvents = True
            Try

            ' Clear current control data
            If Not _cfg.IsInitialised Then
                ' Only the first load clears the controls and takes the ID from SpawnParameters;
                ' later refreshes keep the current ID, including one set by Main_Save, so a saved
                ' new record reloads as an existing one.
                f.ProductFullName = Nothing
                f.ProductID = Nothing
                f.SupplierPriceID = Nothing
                f.BatchPriceTextBox.Value = Nothing
                f.BatchSizeTextBox.Value = Nothing
                f.StockTypeIDComboBox.SelectedValue = Nothing
                f.SupplierIDComboBox.SelectedValue = Nothing
                f.ProductVolumeTextBox.Value = Nothing
                f.SupplierQuoteIDComboBox.SelectedValue = Nothing
                f.CurrencyCodeTextBox.Value = Nothing

                'Id
                f.SupplierPriceID = _cfg.SpawnParameters.SupplierPriceID
            End If

            ' Load datasets from datalayer
            LoadScreenData()
            ' Exit Sub still passes through the Finally, but skips the IsDirty reset at the end of
            ' the method.
            If _cfg.IsAbortAndClose Then
                ' Enable the Screen Events
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Assign Dataset values to controls
            If f.SupplierPriceID.HasValue Then f.ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SupplierPrice.Fields.PRODUCTFULLNAME, True)
            If f.SupplierPriceID.HasValue Then f.ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.SupplierPrice.Fields.PRODUCTID, True)
            ' A new record takes its product from the spawn parameters on the first load only.
            If Not f.SupplierPriceID.HasValue AndAlso Not _cfg.IsInitialised Then f.ProductID = _cfg.SpawnParameters.ProductID
            If f.SupplierPriceID.HasValue Then f.BatchPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SupplierPrice.Fields.BATCHPRICE, True)
            If f.SupplierPriceID.HasValue Then f.BatchSizeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.SupplierPrice.Fields.BATCHSIZE, True)

            SCREENDATA.StockTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
            If Not SCREENDATA.StockTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockTypeIDComboBox_CACHEITEM, False, False)
            f.StockTypeIDComboBox.Initialize(SCREENDATA.StockTypeIDComboBox_CACHEITEM.Data, Silos.StockType.Fields.STOCKTYPEID, Silos.StockType.Fields.STOCKTYPENAME)
            If f.SupplierPriceID.HasValue Then f.StockTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.SupplierPrice.Fields.STOCKTYPEID, True)


            ' The argument is True only when there is no SupplierPriceID, that is for a new
            ' record.
            SCREENDATA.SupplierIDComboBox_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(Not f.SupplierPriceID.HasValue)
            If Not SCREENDATA.SupplierIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierIDComboBox_CACHEITEM, False, False)
            f.SupplierIDComboBox.Initialize(SCREENDATA.SupplierIDComboBox_CACHEITEM.Data, Silos.Supplier_SimpleList.Fields.SUPPLIERID, Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)
            If f.SupplierPriceID.HasValue Then f.SupplierIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.SupplierPrice.Fields.SUPPLIERID, True)


            ' An existing record shows its stored volume; a new record with a product shows that
            ' product's volume, and with neither the box keeps its current value.
            If f.SupplierPriceID.HasValue Then
                f.ProductVolumeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SupplierPrice.Fields.PRODUCTVOLUME, True)
            ElseIf f.ProductID.HasValue Then
                f.ProductVolumeTextBox.Value = RENNONOR.DataLayer.Product.Get(f.ProductID).GetSingleValue(Of Decimal?)(Silos.Product.Fields.PRODUCTVOLUME, True)
            End If

            ' The quote list depends on both stock type and supplier: on the first load of a new
            ' record both are still empty, so the quote combo is disabled and unfilled, and it is
            ' filled only by a refresh that finds both selected.
            If f.StockTypeIDComboBox.SelectedValue.HasValue And f.SupplierIDComboBox.SelectedValue.HasValue Then
                f.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
                SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(
                    Nothing,
                    Not f.SupplierPriceID.HasValue,
                    f.StockTypeIDComboBox.SelectedValue,
                    f.SupplierIDComboBox.SelectedValue,
                    Nothing)
                If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
                f.SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
            Else
                f.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
            If f.SupplierPriceID.HasValue Then f.SupplierQuoteIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.SupplierPrice.Fields.SUPPLIERQUOTEID, True)

            ' An existing record shows its stored currency; a new record with a selected quote
            ' reads that quote's currency through a second SupplierQuote lookup by quote ID alone.
            If f.SupplierPriceID.HasValue Then
                f.CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SupplierPrice.Fields.CURRENCYCODE, True)
            ElseIf f.SupplierQuoteIDComboBox.SelectedValue.HasValue Then
                f.CurrencyCodeTextBox.Value = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, Nothing, f.SupplierQuoteIDComboBox.SelectedValue).GetSingleValue(Of String)(Silos.SupplierQuote.Fields.CURRENCYCODE, True)
            End If


            Finally
            ' Enable the Screen Events
            WFSV.IsSuppressEvents = False
            End Try
            ' IsDirty flag
            IsDirty = False
        End Sub
        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Nothing for a new record, since ProductFullName is cleared on the first load and is only
        ''' filled from a stored record.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ProductFullName
        End Function
#End Region 'Initialisation

#Region " PreSave "
        ''' <summary>
        ''' Checks only the two text boxes against their MinValue and shows all failures in one
        ''' message, while an empty box passes; for example, if MinValue were 1 and the case size 0,
        ''' the case size line is listed and the method returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim f As Fields = _cfg.Fields
            Dim errors As New List(Of String)

            ' Validation
            If f.BatchPriceTextBox.Value IsNot Nothing AndAlso f.BatchPriceTextBox.Value < f.BatchPriceTextBox.MinValue Then
                errors.Add(String.Format("* Case Price is less than the minimum value ({0})", f.BatchPriceTextBox.MinValue))
            End If
            If f.BatchSizeTextBox.Value IsNot Nothing AndAlso f.BatchSizeTextBox.Value < f.BatchSizeTextBox.MinValue Then
                errors.Add(String.Format("* Case Size is less than the minimum value ({0})", f.BatchSizeTextBox.MinValue))
            End If

            ' Display errors
            If errors.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))

            Return (errors.Count = 0)
        End Function
#End Region 'PreSave

#Region " Save "
        ''' <summary>
        ''' Sends batch price, batch size, product, record ID and selected quote to the data layer;
        ''' a Nothing SupplierPriceID is passed for a new record.
        ''' </summary>
        Public Function Main_Save() As Boolean
            Dim f As Fields = _cfg.Fields

            Dim procResult As ProcResult = RENNONOR.DataLayer.SupplierPrice.Save(CType(f.BatchPriceTextBox.Value, Decimal?), CType(f.BatchSizeTextBox.Value, Int32?), f.ProductID, f.SupplierPriceID, f.SupplierQuoteIDComboBox.SelectedValue)

            If procResult.Success Then
                ' Storing the returned ID means the next RefreshControls loads this row as an
                ' existing record.
                f.SupplierPriceID = procResult.ReturnValue
                IsDirty = False
            Else
                ' Only results that are not validation failures are logged, but every failure is
                ' shown to the user.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success
        End Function
#End Region 'Save

#Region " Delete "

        ''' <summary>
        ''' Returns True on success; on failure it logs non-validation errors, shows the user
        ''' message and returns False.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim procResult = RENNONOR.DataLayer.SupplierPrice.Delete(_cfg.Fields.SupplierPriceID)
            If procResult.Success Then
                Return True
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                Return False
            End If

        End Function
#End Region

    End Class

End Namespace
