' Moves supplier invoice data between the data layer and the editor fields. RefreshControls clears
' the fields on first load and fetches the invoice row into SCREENDATA.CacheItem. It then fills
' each field from that row when an invoice ID exists. A new invoice is filled instead from the
' spawn parameters, the system date and the supplier's record. Main_PreSave checks minimum totals,
' Main_Save writes the fields back and keeps the returned ID, and Delete removes the invoice.
' Failed saves and deletes show the user message and log non-validation errors.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports SupplierInvoiceFields = QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields
Imports SupplierSearchFields = QUAVIRA.Common.DAL.Silos.Supplier_Search.Fields
Imports SupplierFields = QUAVIRA.Common.DAL.Silos.Supplier.Fields

Namespace SupplierInvoice.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

#Region " C'tor "

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#End Region

#Region " Body - Methods - Load Screen Data "

    ''' <summary>
    ''' Throws when the fetch fails or does not return exactly one row, with different flags for
    ''' each case. With no invoice ID, the cache is emptied, and later reads from it are all guarded
    ''' by InvoiceID.HasValue.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .InvoiceID.HasValue Then
          Dim cacheItem = RENNONOR.DataLayer.SupplierInvoice.Get(Nothing, Nothing, Nothing, Nothing, .InvoiceID, Nothing)
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

#End Region

#Region " Methods - Refresh Screen Data "

    Public Sub RefreshControls()

      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        Try
        ' Only before the first ShowScreen completes does this clear every field and take
        ' InvoiceID from the spawn parameters. Later refreshes keep the current InvoiceID,
        ' including one set by Main_Save.
        If Not _cfg.IsInitialised Then
          .InvoiceID = Nothing
          .InvoiceDateDatePicker.Value = Nothing
          .InvoiceNoTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .SupplierID = Nothing
          .TotalExcVATTextBox.Value = Nothing
          .TotalIncVATTextBox.Value = Nothing
          .TotalVATTextBox.Value = Nothing
          .CurrencyID = Nothing
          .CurrencyCodeTextBox.Value = Nothing
          .InvoiceID = _cfg.SpawnParameters.InvoiceID
        End If
        LoadScreenData()
        ' Leaves the fields as they are and lifts event suppression if an abort is already
        ' pending.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If
        ' An existing invoice takes its date from the row. A new one gets the system date only on
        ' first load, so a date the user picked survives later refreshes.
        If .InvoiceID.HasValue Then .InvoiceDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SupplierInvoiceFields.INVOICEDATE, True)
        If Not .InvoiceID.HasValue Then
          If Not _cfg.IsInitialised Then .InvoiceDateDatePicker.Value = RENNONOR.SysDate
        End If
        If .InvoiceID.HasValue Then .InvoiceNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SupplierInvoiceFields.INVOICENO, True)
        If .InvoiceID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SupplierInvoiceFields.NOTES, True)
        If .InvoiceID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SupplierInvoiceFields.SUPPLIERID, True)
        If Not .InvoiceID.HasValue Then
          If Not _cfg.IsInitialised Then .SupplierID = _cfg.SpawnParameters.SupplierID
        End If
        SupplierIDSelector_SetDisplayValue()
        If .InvoiceID.HasValue Then .TotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SupplierInvoiceFields.TOTALEXCVAT, True)
        ' On first load the total was just cleared, so this runs only when a later refresh finds
        ' an unsaved invoice with a total typed in. The validation is rerun as if focus had left
        ' the box, and any message is shown.
        If Not .InvoiceID.HasValue Then
          If Not .TotalExcVATTextBox.Value Is Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.TotalExcVATTextBox_Validated(.TotalExcVATTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .InvoiceID.HasValue Then .TotalIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SupplierInvoiceFields.TOTALINCVAT, True)
        If .InvoiceID.HasValue Then .TotalVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SupplierInvoiceFields.TOTALVAT, True)
        If Not .InvoiceID.HasValue Then
          If Not .TotalVATTextBox.Value Is Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.TotalVATTextBox_Validated(.TotalVATTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .InvoiceID.HasValue Then .CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SupplierInvoiceFields.CURRENCYID, True)
        If Not .InvoiceID.HasValue Then
          ' For a new invoice, the currency follows the supplier's record on every refresh, so
          ' choosing another supplier changes it.
          If .SupplierID.HasValue Then .CurrencyID = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of Integer?)(SupplierFields.CURRENCYID, True)
        End If
        If .InvoiceID.HasValue Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SupplierInvoiceFields.CURRENCYCODE, True)
        If Not .InvoiceID.HasValue Then
          If .SupplierID.HasValue Then .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(SupplierFields.CURRENCYCODE, True)
        End If
        Finally
        ' Lifted in Finally so that handlers fire again even when loading throws.
        WFSV.IsSuppressEvents = False
        End Try
        ' Reached only when loading completes without an exception, so a failed refresh leaves
        ' IsDirty unchanged.
        IsDirty = False
      End With

    End Sub

#End Region

#Region " Methods - Set Control Initial Values "

    Public Sub SetControlInitialValues()

      With _cfg.Fields

        ' Only the date picker gets an initial value.
        .InvoiceDateDatePicker.InitialValue = .InvoiceDateDatePicker.Value

      End With

    End Sub

#End Region

#Region " Methods - Set Display Values "

    ''' <summary>
    ''' Looks up the supplier by ID and throws if the search fails. The name comes from the first
    ''' row. The box is emptied when there is no ID or no row.
    ''' </summary>
    Public Sub SupplierIDSelector_SetDisplayValue()
      With _cfg.Fields
        If .SupplierID.HasValue Then
          Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim dataTable = searchResult.Data
          If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dataTable) Then
            .SupplierIDSelector.Value = dataTable.Rows(0).Field(Of String)(SupplierSearchFields.SUPPLIERNAME).ToString
          Else
            .SupplierIDSelector.Value = Nothing
          End If
        Else
          .SupplierIDSelector.Value = Nothing
        End If
      End With
    End Sub

#End Region

#Region " Methods - Specials "

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errList As New List(Of String)
        ' Empty totals are skipped. Each total below its MinValue adds one line, and all lines
        ' appear in a single message box. For example, if Total VAT is -5 and its MinValue is 0,
        ' one line is shown and False is returned.
        If .TotalExcVATTextBox.Value IsNot Nothing AndAlso .TotalExcVATTextBox.Value < .TotalExcVATTextBox.MinValue Then errList.Add(String.Format("* Total Exc VAT is less than the minimum value ({0})", .TotalExcVATTextBox.MinValue))
        If .TotalVATTextBox.Value IsNot Nothing AndAlso .TotalVATTextBox.Value < .TotalVATTextBox.MinValue Then errList.Add(String.Format("* Total VAT is less than the minimum value ({0})", .TotalVATTextBox.MinValue))
        If errList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errList), False)
        Return errList.Count = 0
      End With
    End Function

#End Region

#Region " Methods - Save "

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' InvoiceID is Nothing for a new invoice. On success the returned value becomes InvoiceID,
        ' so the next save and refresh use that ID.
        Dim res = RENNONOR.DataLayer.SupplierInvoice.Save(
          .CurrencyID,
          .InvoiceDateDatePicker.Value,
          .InvoiceID,
          CStr(.InvoiceNoTextBox.Value),
          CStr(.NotesTextBox.Value),
          .SupplierID,
          .TotalExcVATTextBox.Value,
          .TotalIncVATTextBox.Value,
          .TotalVATTextBox.Value
        )
        If res.Success Then
          .InvoiceID = res.ReturnValue
          IsDirty = False
        Else
          If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
          MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied whether the save succeeded or failed.
        _cfg.HasRowVersionValidation = res.HasRowVersionValidation
        Return res.Success
      End With
    End Function

#End Region

#Region " Methods - Delete "

    Public Function Delete() As Boolean
      ' Deletes using the current InvoiceID. Failures are handled as in Main_Save.
      Dim res = RENNONOR.DataLayer.SupplierInvoice.Delete(_cfg.Fields.InvoiceID)
      If res.Success Then
        Return True
      Else
        If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
        MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
        Return False
      End If
    End Function

#End Region

  End Class

End Namespace
