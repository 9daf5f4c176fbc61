' Moves one client receipt between the data layer and the editor's fields. RefreshControls fills
' the fields either from the stored receipt found by ClientReceiptID or, for a new receipt, from
' the spawn parameters and defaults. Main_PreSave then checks the amount and Main_Save writes the
' fields back. Shared state lives on Configuration: the field values, the loaded rows in
' SCREENDATA, and IsInitialised, which separates first-load work from later refreshes.
Imports WINFC = CloudStreet.WinForms.Constants
Imports WINFS = CloudStreet.WinForms.Structures
Imports WINFSV = CloudStreet.WinForms.Settings.WFSV
Imports WINFH = CloudStreet.WinForms.Helpers
Imports DAL = QUAVIRA.Common.DAL
Imports WWFS = QUAVIRA.Common.Structures
Imports WWFC = QUAVIRA.Common.Constants
Imports WWFH = QUAVIRA.Common.Helpers
Imports WINFHMBX = CloudStreet.WinForms.Helpers.MessageBoxHelper

Namespace ClientPayment.Editor
Public Class DataBinder

  ''' <summary>
  ''' Every method reaches the fields, spawn parameters and custom methods through this shared
  ''' configuration.
  ''' </summary>
  Private ReadOnly _cfg As QUAVIRA.Main.Screens.ClientPayment.Editor.Configuration

  ''' <summary>
  ''' True means unsaved edits. Configuration.Refresh skips RefreshControls while it is set, unless
  ''' the screen is uninitialised or SCREENDATA is invalid.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  ' ========================================================================
  Public Sub New(ByVal configuration As QUAVIRA.Main.Screens.ClientPayment.Editor.Configuration)
    ' ========================================================================
    _cfg = configuration
    Me.IsDirty = False
  End Sub
  ' ========================================================================
  Private Sub LoadScreenData()
    ' ========================================================================
    With _cfg.Fields

      If .ClientReceiptID.HasValue Then
        Dim cacheItem As DAL.Framework.CacheItem
        cacheItem = WWFH.RENNONOR.DataLayer.ClientReceipt.Get(Nothing, Nothing, Nothing, .ClientReceiptID, Nothing, Nothing, Nothing, False, False)
        ' A failed fetch, or a result that is not exactly one row, throws. The exception passes
        ' through RefreshControls to Configuration.Refresh, which aborts the screen.
        If Not cacheItem.Success Then Throw New WWFS.ScreenDataException(cacheItem, False, False)
        If Not cacheItem.IsSingleRow Then Throw New WWFS.ScreenDataException(cacheItem, True, False)

        SCREENDATA.CacheItem = cacheItem
      Else
        ' The cache is cleared so a previously loaded receipt cannot leak into a new one.
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub
  ' --------------------------------------------------------------------------------
  Public Sub RefreshControls()
    ' ========================================================================
    With _cfg.Fields
      ' Events are suppressed so the handlers wired by Controller ignore programmatic changes, and
      ' Finally turns them back on even when a load throws.
      WINFSV.IsSuppressEvents = True
      Try

      ' Only the first refresh clears the fields and takes ClientReceiptID from the spawn
      ' parameters. Later refreshes keep the current ID, so once Main_Save stores a new ID the
      ' saved row reloads as an existing receipt.
      If _cfg.IsInitialised = False Then
        .ClientReceiptID = Nothing

        .VoucherNo = Nothing

        .WooCommerceTransactionID = Nothing

        .IsPayment = False

        .SalesOrderID = Nothing

        .ClientID = Nothing
        .PaymentMethodIDComboBox.SelectedValue = Nothing
        .ReceiptAmtTextBox.Value = Nothing
        .ReceiptDateTimeDateTimePicker.Value = Nothing
        .Client_BalanceTextBox.Value = Nothing

        .LocationID = Nothing
        .LocationNameTextBox.Value = Nothing

        .ClientReceiptID = _cfg.SpawnParameters.ClientReceiptID
      End If

      LoadScreenData()

      If _cfg.IsAbortAndClose Then
        WINFSV.IsSuppressEvents = False
        Exit Sub
      End If


      If .ClientReceiptID.HasValue Then
        .VoucherNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientReceipt.Fields.VOUCHERNO, True)
      End If

      If .ClientReceiptID.HasValue Then
        .WooCommerceTransactionID = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ClientReceipt.Fields.WOOCOMMERCETRANSACTIONID, True)
      End If

      ' IsPayment is set to True for an existing record, as only payment rows open this editor, and
      ' is not read from the record. Only a new receipt takes it from the spawn parameters.
      If .ClientReceiptID.HasValue Then
        If Not _cfg.IsInitialised Then
          .IsPayment = True
        End If
      End If

      ' A new receipt takes IsPayment and SalesOrderID from the spawn parameters on the first
      ' refresh only.
      If Not .ClientReceiptID.HasValue Then
        If Not _cfg.IsInitialised Then
          .IsPayment = _cfg.SpawnParameters.IsPayment
        End If
      End If

      If Not .ClientReceiptID.HasValue Then
        If Not _cfg.IsInitialised Then
          .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
        End If
      End If

      ' An existing receipt always takes its client from the stored row.
      If .ClientReceiptID.HasValue Then
        .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientReceipt.Fields.CLIENTID, True)
      End If

      If Not .ClientReceiptID.HasValue Then
        If Not _cfg.IsInitialised Then
          .ClientID = _cfg.SpawnParameters.ClientID
        End If
      End If

      ' For a new receipt with a client, the balance is filled by the custom method. Its message
      ' is shown but does not stop the refresh.
      If Not .ClientReceiptID.HasValue AndAlso .ClientID.HasValue Then
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientBalance(.ClientIDSelector, Nothing)
        If _cfg.CustomMethodResult.HasMessage Then WINFHMBX.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

      Me.ClientIDSelector_SetDisplayValue()

      ' The payment method list is reloaded and rebound on every refresh, and a failed load
      ' throws.
      SCREENDATA.PaymentMethodIDComboBox_CACHEITEM = WWFH.RENNONOR.DataLayer.PaymentMethod.Get(True, True, False)
      If Not SCREENDATA.PaymentMethodIDComboBox_CACHEITEM.Success Then Throw New WWFS.ScreenDataException(SCREENDATA.PaymentMethodIDComboBox_CACHEITEM, False, False)
      .PaymentMethodIDComboBox.Initialize(SCREENDATA.PaymentMethodIDComboBox_CACHEITEM.Data, DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODID, DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)
      If .ClientReceiptID.HasValue Then
        .PaymentMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientReceipt.Fields.PAYMENTMETHODID, True)
      End If

      If .ClientReceiptID.HasValue Then
        .ReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.ClientReceipt.Fields.RECEIPTAMT, True)
      End If

      If .ClientReceiptID.HasValue Then
        .ReceiptDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.ClientReceipt.Fields.RECEIPTDATETIME, True)
      End If

      ' A new receipt defaults to the system date and time, but only on the first refresh.
      If Not .ClientReceiptID.HasValue Then
        If Not _cfg.IsInitialised Then
          .ReceiptDateTimeDateTimePicker.Value = WWFH.RENNONOR.SysDateTime
        End If
      End If

      If .ClientReceiptID.HasValue Then
        .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientReceipt.Fields.LOCATIONID, True)
      End If

      ' A new receipt linked to a sales order takes the order's sale location. Without one, the
      ' location stays Nothing.
      If Not .ClientReceiptID.HasValue Then
        If .SalesOrderID.HasValue Then
          .LocationID = WWFH.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.SALELOCATIONID, True)
        End If
      End If

      If .ClientReceiptID.HasValue Then
        .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ClientReceipt.Fields.LOCATIONNAME, True)
      End If

      If Not .ClientReceiptID.HasValue Then
        If .SalesOrderID.HasValue Then
          .LocationNameTextBox.Value = WWFH.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALELOCATIONNAME, True)
        End If
      End If

      Finally
      WINFSV.IsSuppressEvents = False
      End Try

      ' Cleared after loading, so freshly loaded values do not count as edits.
      Me.IsDirty = False
    End With
  End Sub
  ' --------------------------------------------------------------------------------
  Public Sub SetControlInitialValues()
    With _cfg.Fields
      ' Configuration.ShowScreen calls this after Refresh, so the baseline is the loaded or
      ' defaulted date.
      .ReceiptDateTimeDateTimePicker.InitialValue = .ReceiptDateTimeDateTimePicker.Value
    End With
  End Sub
  ' --------------------------------------------------------------------------------
  Public Sub ClientIDSelector_SetDisplayValue()
    With _cfg.Fields
      ' lookup display value from table
      If .ClientID.HasValue Then
        ' A failed search throws. An empty result clears the selector instead of leaving a stale
        ' name.
        Dim searchResult = WWFH.RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
        If Not searchResult.Success Then Throw New WWFS.ScreenDataException(searchResult)
        Dim lookupRow = searchResult.Data
        If WWFH.GeneralHelpers.IsNotEmpty(lookupRow) Then
          .ClientIDSelector.Value = lookupRow.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
        Else
          .ClientIDSelector.Value = Nothing
        End If
      Else
        .ClientIDSelector.Value = Nothing
      End If
    End With
  End Sub
  ' --------------------------------------------------------------------------------
  Public Function Main_PreSave() As Boolean
    ' ========================================================================
    With _cfg.Fields
      Dim errList As New List(Of String)

      ' An empty amount passes. For example, with a MinValue of 0.01, an amount of 0 adds one
      ' message and the function returns False.
      If .ReceiptAmtTextBox.Value IsNot Nothing Then
        If .ReceiptAmtTextBox.Value < .ReceiptAmtTextBox.MinValue Then errList.Add(String.Format("* Payment/Refund Amount is less than the minimum value ({0})", .ReceiptAmtTextBox.MinValue))
      End If


      ' All messages appear together in one box, one per line.
      If errList.Count > 0 Then WINFHMBX.ShowOK(String.Join(vbCrLf, errList), False)
      Return (errList.Count = 0)

    End With
  End Function
  ' --------------------------------------------------------------------------------
  Public Function Main_Save() As Boolean
    ' ========================================================================
    With _cfg.Fields
      Dim result As DAL.Framework.ProcResult

      ' ClientReceiptID is passed as it stands, Nothing for a new receipt. IsPayment is read with
      ' .Value, relying on the value set on the first refresh.
      result = WWFH.RENNONOR.DataLayer.ClientReceipt.Save(
        .ClientID,
        .ClientReceiptID,
        .IsPayment.Value,
        .LocationID,
        .PaymentMethodIDComboBox.SelectedValue,
        .ReceiptAmtTextBox.Value,
        .ReceiptDateTimeDateTimePicker.Value,
        .SalesOrderID,
        .VoucherNo,
        .WooCommerceTransactionID)

      If result.Success Then
        ' The returned value becomes the receipt ID, so the next refresh treats the row as
        ' existing.
        .ClientReceiptID = result.ReturnValue
        Me.IsDirty = False
      Else
        ' Only non-validation failures are logged, while each failure shows its user message.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        WINFHMBX.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' This is copied whether the save succeeded or failed.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      Return result.Success

    End With
  End Function

End Class
End Namespace
