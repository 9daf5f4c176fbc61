' Loads one client receipt, or prepares a new one, into the editor's controls; checks two amounts
' before saving; and writes the control values back through the data layer. RefreshControls is the
' entry point. It blanks the fields on first use, calls LoadScreenData to put the record into the
' shared SCREENDATA cache, then fills each field. An existing receipt is filled from that cached
' row, and a new one from the spawn parameters, the linked sales order and the custom methods.
' Event suppression on WFSV stops control handlers firing while values are assigned, and IsDirty
' is cleared once the fill completes. Main_PreSave returns False when an amount is below its
' minimum, and Main_Save stores the returned ID so a later refresh loads the saved row.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms

Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI

Imports QUAVIRA.Main.UIHelpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.GridViews
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared editor state (fields, spawn parameters, custom methods and flags); every member
        ''' reads and writes through it rather than keeping its own copies.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared on construction, after a completed refresh and after a successful save; nothing
        ''' in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            _IsDirty = False
        End Sub


        ''' <summary>
        ''' With no ClientReceiptID the cache is cleared, which is why every later read of
        ''' SCREENDATA.CacheItem is guarded by a ClientReceiptID IsNot Nothing check.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ClientReceiptID Is Nothing Then
                    SCREENDATA.CacheItem = Nothing
                Else
                    Dim ci As CacheItem = RENNONOR.DataLayer.ClientReceipt.Get(ClientReceiptID:=.ClientReceiptID)
                    ' A failed fetch and a result that is not exactly one row both abort the load;
                    ' the extra True argument marks the row-count case.
                    If Not ci.Success Then Throw New ScreenDataException(ci)
                    If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True)
                    SCREENDATA.CacheItem = ci
                End If

            End With

        End Sub

        Public Sub RefreshControls()

            'set the controls initial data values

            With _cfg.Fields

                ' Assigning control values below would otherwise raise their change events; the
                ' Finally block turns suppression off again even when a load throws.
                WFSV.IsSuppressEvents = True

                Try

                ' Runs only before the configuration is initialised: every field is blanked and
                ' the ID comes from the spawn parameters. On later refreshes the current
                ' ClientReceiptID is kept, for example the one Main_Save stored.
                If Not _cfg.IsInitialised Then
                    .ClientReceiptID = Nothing
                    .VoucherNo = Nothing
                    .WooCommerceTransactionID = Nothing
                    .IsPayment = False
                    .SalesOrderID = Nothing
                    .ClientID = Nothing
                    .PaymentMethodIDComboBox.SelectedValue = Nothing
                    .ReceiptDateTimeDateTimePicker.Value = Nothing
                    .VoucherNoTextTextBox.Value = Nothing
                    .Amount_TenderedTextBox.Value = Nothing
                    .ChangeTextBox.Value = Nothing
                    .Client_BalanceTextBox.Value = Nothing
                    .LocationID = Nothing
                    .OutstandingReceiptAmt = Nothing
                    .LocationNameTextBox.Value = Nothing
                    .ReceiptAmtTextBox.Value = Nothing
                    .ClientReceiptID = _cfg.SpawnParameters.ClientReceiptID
                End If

                'get the screen data 
                LoadScreenData()

                ' When the screen is aborting nothing is filled and only suppression is lifted.
                If Not _cfg.IsAbortAndClose Then

                    ' Each field follows one pattern: an existing receipt reads from the cached
                    ' row, and a new receipt takes a default, usually only on first initialisation
                    ' so a refresh does not overwrite what the user entered.
                    If .ClientReceiptID IsNot Nothing Then .VoucherNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientReceipt.Fields.VOUCHERNO)
                    If .ClientReceiptID IsNot Nothing Then .WooCommerceTransactionID = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientReceipt.Fields.WOOCOMMERCETRANSACTIONID)
                    If .ClientReceiptID IsNot Nothing Then If Not _cfg.IsInitialised Then .IsPayment = False
                    If .ClientReceiptID Is Nothing Then If Not _cfg.IsInitialised Then .IsPayment = False
                    If .ClientReceiptID Is Nothing Then If Not _cfg.IsInitialised Then .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
                    If .ClientReceiptID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientReceipt.Fields.CLIENTID)
                    If .ClientReceiptID Is Nothing Then If Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
                    ' For a new receipt with a known client, the client balance is set through the
                    ' custom method, and any message it returns is shown to the user.
                    If .ClientReceiptID Is Nothing Then
                        If .ClientID IsNot Nothing Then
                            _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientBalance(.ClientIDSelector, Nothing)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    ' Turns ClientID into the name shown in the selector; this must follow the
                    ' ClientID assignments above.
                    ClientIDSelector_SetDisplayValue()

                    'set the lookups
                    SCREENDATA.PaymentMethodIDComboBox_CACHEITEM = RENNONOR.DataLayer.PaymentMethod.Get()
                    ' The payment method lookup is reloaded on every refresh, and a failed load
                    ' throws like the main record does.
                    If Not SCREENDATA.PaymentMethodIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PaymentMethodIDComboBox_CACHEITEM)
                    .PaymentMethodIDComboBox.Initialize(SCREENDATA.PaymentMethodIDComboBox_CACHEITEM.Data, Silos.PaymentMethod.Fields.PAYMENTMETHODID, Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)

                    'set the form's data objects initial values
                    If .ClientReceiptID IsNot Nothing Then .PaymentMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientReceipt.Fields.PAYMENTMETHODID)
                    ' Events are suppressed, so for a new receipt the selection-changed handler is
                    ' called directly with a null EventArgs to apply what a selected payment
                    ' method would normally trigger.
                    If .ClientReceiptID Is Nothing Then
                        If .PaymentMethodIDComboBox.SelectedValue IsNot Nothing Then
                            _cfg.CustomMethodResult = _cfg.CustomMethods.PaymentMethodIDComboBox_SelectedValueChanged(sender:=.PaymentMethodIDComboBox, e:=Nothing)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    If .ClientReceiptID IsNot Nothing Then .ReceiptDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ClientReceipt.Fields.RECEIPTDATETIME)
                    ' A new receipt's date defaults to the system date only on first
                    ' initialisation, so later refreshes keep the date the user picked.
                    If .ClientReceiptID Is Nothing Then If Not _cfg.IsInitialised Then .ReceiptDateTimeDateTimePicker.Value = RENNONOR.SysDateTime
                    If .ClientReceiptID IsNot Nothing Then .VoucherNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientReceipt.Fields.VOUCHERNOTEXT)
                    ' As with the payment method, amount recalculation is invoked by hand, once
                    ' for each amount control that already holds a value.
                    If .ClientReceiptID Is Nothing Then
                        If .VoucherNoTextTextBox.Value IsNot Nothing Then
                            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender:=.VoucherNoTextTextBox, e:=Nothing)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    If .ClientReceiptID Is Nothing Then
                        If .Amount_TenderedTextBox.Value IsNot Nothing Then
                            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender:=.Amount_TenderedTextBox, e:=Nothing)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    ' For a new receipt linked to a sales order, location, outstanding amount and
                    ' location name all come from that order; each one fetches the order again.
                    If .ClientReceiptID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientReceipt.Fields.LOCATIONID)
                    If .ClientReceiptID Is Nothing Then
                        If .SalesOrderID IsNot Nothing Then
                            .LocationID = RENNONOR.DataLayer.SalesOrder.Get(SALESORDERID:=.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALELOCATIONID)
                        End If
                    End If
                    If .ClientReceiptID IsNot Nothing Then .OutstandingReceiptAmt = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientReceipt.Fields.OUTSTANDINGRECEIPTAMT)
                    If .ClientReceiptID Is Nothing Then
                        If .SalesOrderID IsNot Nothing Then
                            .OutstandingReceiptAmt = RENNONOR.DataLayer.SalesOrder.Get(SALESORDERID:=.SalesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.OUTSTANDINGRECEIPTAMT)
                        End If
                    End If
                    If .ClientReceiptID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientReceipt.Fields.LOCATIONNAME)
                    If .ClientReceiptID Is Nothing Then
                        If .SalesOrderID IsNot Nothing Then
                            .LocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(SALESORDERID:=.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALELOCATIONNAME)
                        End If
                    End If
                    ' A new receipt's amount defaults to the order's outstanding amount, so an
                    ' order with 250.00 outstanding gives ReceiptAmt 250.00 and
                    ' OutstandingReceiptAmt 250.00, and UpdateAmounts then runs with the receipt
                    ' amount box as sender.
                    If .ClientReceiptID IsNot Nothing Then .ReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientReceipt.Fields.RECEIPTAMT)
                    If .ClientReceiptID Is Nothing Then
                        If .SalesOrderID IsNot Nothing Then
                            .ReceiptAmtTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(SALESORDERID:=.SalesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.OUTSTANDINGRECEIPTAMT)
                        End If
                    End If
                    If .ClientReceiptID Is Nothing Then
                        If .ReceiptAmtTextBox.Value IsNot Nothing Then
                            _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateAmounts(sender:=.ReceiptAmtTextBox, e:=Nothing)
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If

                    ' Suppression is lifted before IsDirty is cleared, so the values assigned
                    ' during the fill are not counted as user edits.
                    WFSV.IsSuppressEvents = False

                    _IsDirty = False

                Else

                    WFSV.IsSuppressEvents = False

                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Records the loaded receipt date as the picker's initial value; the date picker is the
        ''' only control given one here.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields

                .ReceiptDateTimeDateTimePicker.InitialValue = .ReceiptDateTimeDateTimePicker.Value

            End With

        End Sub

        ''' <summary>
        ''' A null ClientID or a search with no rows leaves the selector empty, while a failed
        ''' search throws a ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()

            With _cfg.Fields

                If .ClientID Is Nothing Then
                    .ClientIDSelector.Value = Nothing
                Else
                    Dim searchResult As CacheItem = RENNONOR.DataLayer.Client_Search.Get(ClientID:=.ClientID)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim dt As DataTable = searchResult.Data
                    If GeneralHelpers.IsNotEmpty(dt) Then
                        ' Only the first row's client name is used.
                        .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Silos.Client_Search.Fields.CLIENTNAME).ToString
                    Else
                        .ClientIDSelector.Value = Nothing
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Collects one message per amount below its control's MinValue, skipping empty amounts,
        ''' and shows them all in a single box. For example, ReceiptAmt -5 with MinValue 0 adds one
        ''' line and returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim ls As New List(Of String)

                If .Amount_TenderedTextBox.Value IsNot Nothing Then
                    If .Amount_TenderedTextBox.Value < .Amount_TenderedTextBox.MinValue Then ls.Add($"* Amount Tendered is less than the minimum value ({.Amount_TenderedTextBox.MinValue})")
                End If
                If .ReceiptAmtTextBox.Value IsNot Nothing Then
                    If .ReceiptAmtTextBox.Value < .ReceiptAmtTextBox.MinValue Then ls.Add($"* Amount Received is less than the minimum value ({.ReceiptAmtTextBox.MinValue})")
                End If

                If ls.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, ls))

                Return ls.Count = 0

            End With

        End Function

        ''' <summary>
        ''' Passes the current ClientReceiptID with every other field value, so the same call serves
        ''' both new and existing receipts.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                'save the records
                Dim pr As ProcResult = RENNONOR.DataLayer.ClientReceipt.Save(ClientID:=.ClientID, _
                                                                            ClientReceiptID:=.ClientReceiptID, _
                                                                            IsPayment:=.IsPayment, _
                                                                            LocationID:=.LocationID, _
                                                                            PaymentMethodID:=.PaymentMethodIDComboBox.SelectedValue, _
                                                                            ReceiptAmt:=.ReceiptAmtTextBox.Value, _
                                                                            ReceiptDateTime:=.ReceiptDateTimeDateTimePicker.Value, _
                                                                            SalesOrderID:=.SalesOrderID, _
                                                                            VoucherNo:=.VoucherNo, _
                                                                            WooCommerceTransactionID:=.WooCommerceTransactionID)

                'handle the data binding completion
                If pr.Success Then .ClientReceiptID = pr.ReturnValue : _IsDirty = False Else If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)

                ' On success the returned value becomes the ClientReceiptID and IsDirty is
                ' cleared. Failures other than validation are logged, and every failure shows its
                ' user message.
                If Not pr.Success Then MessageBoxHelper.ShowOK(pr.UserErrorMessage())

                ' The row-version flag is copied from the result whether or not the save
                ' succeeded, so the caller can tell why it failed.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
                Return pr.Success

            End With

        End Function

    End Class

End Namespace
