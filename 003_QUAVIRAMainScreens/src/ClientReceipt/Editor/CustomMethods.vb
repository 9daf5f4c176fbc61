' Supplies the client receipt editor's hooks, all working on the fields, data binder and business
' logic reached through one shared Configuration. On a new receipt, initialisation fills in a
' default location and then loads the client balance. Changing the payment method, choosing a
' voucher or entering a tendered amount keeps the voucher, receipt amount and change fields
' consistent; the voucher hook sets the receipt amount first and then relies on UpdateAmounts to
' cap it. PreSave asks for confirmations before the save, and PostSave then recalculates the
' linked sales order and the client balance.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures



Namespace ClientReceipt.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set once by the constructor; every hook reads and writes the screen through it.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields

                'Default the Location based on the User's currently selected Location
                If Not .ClientReceiptID.HasValue Then
                    ' Only a new receipt (no ClientReceiptID yet) gets a default location; an
                    ' existing receipt keeps its saved one.
                    Dim userCache = RENNONOR.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False)
                    If Not userCache.Success Then Return New CustomMethodError(userCache)
                    If Not userCache.IsSingleRow Then Return New CustomMethodSingleRowDataError(userCache)

                    .LocationID = userCache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
                    .LocationNameTextBox.Value = userCache.Data.Rows(0).Field(Of String)(Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONNAME)

                    'If the User has NO set Location, then default to WAREHOUSE
                    If Not .LocationID.HasValue Then
                        ' The lookup must return exactly one row; any other count ends
                        ' initialisation with a single-row error.
                        Dim locCache = RENNONOR.DataLayer.Location.Get(False, False, 3, False)
                        If Not locCache.Success Then Return New CustomMethodError(locCache)
                        If Not locCache.IsSingleRow Then Return New CustomMethodSingleRowDataError(locCache)

                        .LocationID = locCache.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONID)
                        .LocationNameTextBox.Value = locCache.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
                    End If
                End If

            End With

            ' The balance lookup's result becomes the initialisation result, so a failed lookup is
            ' reported here.
            Return SetClientBalance(Nothing, Nothing)
        End Function


        Friend Function PaymentMethodIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' The voucher ID and its display text are kept only while the selected value is 5;
                ' any other choice clears both so no stale voucher is saved.
                If .PaymentMethodIDComboBox.SelectedValue <> 5 OrElse .PaymentMethodIDComboBox.SelectedValue Is Nothing Then
                    .VoucherNo = Nothing
                    .VoucherNoTextTextBox.Value = Nothing
                End If
                ' Likewise, tendered and change survive only for value 1.
                If .PaymentMethodIDComboBox.SelectedValue <> 1 OrElse .PaymentMethodIDComboBox.SelectedValue Is Nothing Then
                    .Amount_TenderedTextBox.Value = Nothing
                    .ChangeTextBox.Value = Nothing
                End If
            End With
            Return New CustomMethodSuccess()
        End Function


        Friend Function MAIN_EDITVOUCHERNOBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As QUAVIRA.Main.Screens.VoucherNo.Editor.Fields) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Nothing changes if the dialog returns without a voucher.
                If dialogFields.VoucherNo.HasValue Then
                    .VoucherNo = dialogFields.VoucherNo
                    .VoucherNoTextTextBox.Value = dialogFields.VoucherNoTextTextBox.Value
                    ' Choosing a voucher resets the receipt to the full outstanding amount, capped at
                    ' what the voucher has left.
                    .ReceiptAmtTextBox.Value = .OutstandingReceiptAmt
                    ' Passing the voucher textbox as sender sends UpdateAmounts down its voucher
                    ' branch, e.g. outstanding 100 with 60 left on the voucher gives a receipt
                    ' amount of 60.
                    Dim amountsResult = UpdateAmounts(.VoucherNoTextTextBox, e)
                    ' Only a result flagged IsScreenDataException stops here; otherwise the edit
                    ' is marked dirty and permissions are refreshed.
                    If amountsResult.IsScreenDataException Then Return amountsResult


                    _cfg.DataBinder.IsDirty = True

                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
                End If
                Return New QUAVIRA.Common.Structures.CustomMethodSuccess()
            End With
        End Function


        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' The two amount checks are If/ElseIf, so the overpayment prompt is only reached
                ' when the tendered check passes. A tendered amount below the receipt amount is a
                ' hard validation stop.
                If .PaymentMethodIDComboBox.SelectedValue = 1 AndAlso .Amount_TenderedTextBox.Value IsNot Nothing AndAlso .Amount_TenderedTextBox.Value < .ReceiptAmtTextBox.Value Then
                    Return New CustomMethodValidation("Please ensure that 'Amount Tendered' is not less than 'Amount Paid'")

                ' Overpaying is allowed after confirmation, e.g. outstanding 80 and receipt 100
                ' prompts; any answer but Yes cancels the save.
                ElseIf .OutstandingReceiptAmt.HasValue AndAlso .ReceiptAmtTextBox.Value > .OutstandingReceiptAmt Then
                    If MessageBoxHelper.ShowYesNo("The payment amount exceeds the outstanding amount for this Sales Order. Are you sure the amount is correct?", False) <> DialogResult.Yes Then Return New CustomMethodCancel()

                End If



                If .VoucherNo.HasValue Then
                    ' A failed lookup is an error, but an unknown voucher only needs confirmation,
                    ' unlike UpdateAmounts, which demands exactly one row.
                    Dim voucherNoBalance = RENNONOR.DataLayer.VoucherNo_List.Get(Nothing, False, False, .VoucherNo, Nothing)
                    If Not voucherNoBalance.Success Then Return New CustomMethodError(voucherNoBalance)
                    If voucherNoBalance.IsEmpty Then
                        If MessageBoxHelper.ShowYesNo("This Voucher No is not recorded on the system. Are you sure this Voucher No is correct?", False) <> DialogResult.Yes Then
                            Return New CustomMethodCancel
                        End If
                    End If
                End If

                ' Only dates before SysDate prompt; future dates pass silently.
                If .ReceiptDateTimeDateTimePicker.Value < RENNONOR.SysDate AndAlso MessageBoxHelper.ShowYesNo("Are you sure you want to add a Receipt that is not for today?", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel()
                End If

                Return New CustomMethodSuccess()

            End With

        End Function


        Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As QUAVIRA.Common.Structures.ICustomMethodResult

            With _cfg.Fields

                ' A failed save skips all recalculation.
                If Not isTabSuccess Then
                    Return New CustomMethodCancel()
                End If

                Dim result As ProcResult


                If .SalesOrderID.HasValue Then
                    ' Each step returns on its first failure; steps already executed are not
                    ' undone here.
                    Dim salesOrder = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID)
                    If Not salesOrder.Success Then Return New CustomMethodError(salesOrder)
                    If Not salesOrder.IsSingleRow Then Return New CustomMethodSingleRowDataError(salesOrder)

                    ' Confirmation runs only for orders with no WOOCOMMERCEID value.
                    If Not salesOrder.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.WOOCOMMERCEID).HasValue Then
                        result = RENNONOR.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID)
                        If Not result.Success Then Return New CustomMethodError(result)
                    End If

                    ' Line totals are recalculated before the order totals.
                    result = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
                    If Not result.Success Then Return New CustomMethodError(result)

                    result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
                    If Not result.Success Then Return New CustomMethodError(result)

                    Dim creditLines = RENNONOR.DataLayer.SalesOrderCreditLine.Get(Nothing, QUAVIRA.Common.DAL.Constants.Enums.CreditType.StockReturn, Nothing, .SalesOrderID)
                    If Not creditLines.Success Then Return New CustomMethodError(creditLines)
                    ' The stock-return movement runs only when the order has at least one
                    ' stock-return credit line.
                    If Not creditLines.IsEmpty Then
                        result = RENNONOR.DataLayer.Movement_SaleStockReturn.Execute(.SalesOrderID)
                        If Not result.Success Then Return New CustomMethodError(result)
                    End If

                End If

                ' The client balance is recalculated after every successful save, with or without
                ' a sales order.
                result = RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                If Not result.Success Then Return New CustomMethodError(result)

                Return New CustomMethodSuccess()

            End With
        End Function

        Friend Function SetClientBalance(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' Skipped when there is no client or the client ID is 1, leaving the balance
                ' textbox unchanged.
                If .ClientID.HasValue AndAlso .ClientID <> 1 Then
                    Dim balanceResult = RENNONOR.DataLayer.ClientReceipt_Balance.Get(.ClientID)
                    If Not balanceResult.Success Then Return New CustomMethodError(balanceResult)

                    ' If SafeRows yields no row, the null-conditional sets the balance to Nothing.
                    .Client_BalanceTextBox.Value = GeneralHelpers.SafeRows(balanceResult.Data, 0)?.Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE)


                End If

                Return New CustomMethodSuccess()


            End With
        End Function


        ''' <summary>
        ''' Dispatches on the sender's Name. A blank tendered or receipt amount counts as 0, so for
        ''' any sender not matched below, change is cleared and a blank receipt amount is written
        ''' back as 0.
        ''' </summary>
        Friend Function UpdateAmounts(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                Dim amountTendered = CType(.Amount_TenderedTextBox.Value, Decimal?)
                If Not amountTendered.HasValue Then amountTendered = 0
                Dim receiptAmt = CType(.ReceiptAmtTextBox.Value, Decimal?)
                If Not receiptAmt.HasValue Then receiptAmt = 0
                Dim change As Decimal?

                Select Case sender.Name
                    Case .VoucherNoTextTextBox.Name
                        If .VoucherNo.HasValue Then
                            Dim voucherNoBalance = RENNONOR.DataLayer.VoucherNo_List.Get(Nothing, False, False, .VoucherNo, Nothing)
                            If Not voucherNoBalance.Success Then Return New CustomMethodError(voucherNoBalance)
                            If Not voucherNoBalance.IsSingleRow Then Return New CustomMethodSingleRowDataError(voucherNoBalance)

                            ' A Nothing VALUEREMAINING makes the comparison Nothing, which If
                            ' treats as False, so no cap is applied.
                            Dim Balance = voucherNoBalance.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.VoucherNo_List.Fields.VALUEREMAINING)
                            If receiptAmt > Balance Then receiptAmt = Balance

                        End If

                    Case .Amount_TenderedTextBox.Name
                        ' With a sales order, a tendered amount short of the outstanding amount
                        ' becomes the receipt amount (outstanding 100, tendered 60 gives 60);
                        ' otherwise the outstanding amount is used. Negative outstanding amounts
                        ' mirror this with the comparisons reversed.
                        If .SalesOrderID IsNot Nothing AndAlso ((.OutstandingReceiptAmt > 0 AndAlso amountTendered < .OutstandingReceiptAmt) OrElse (.OutstandingReceiptAmt < 0 AndAlso amountTendered > .OutstandingReceiptAmt)) Then
                            receiptAmt = amountTendered
                        Else
                            receiptAmt = .OutstandingReceiptAmt
                        End If

                        ' Change arises only when tendered goes beyond the outstanding amount: 150
                        ' against 100 gives change 50, and -150 against -100 gives (-150 + 100) *
                        ' -1 = 50, so change stays positive.
                        If .SalesOrderID IsNot Nothing AndAlso ((.OutstandingReceiptAmt > 0 AndAlso amountTendered > .OutstandingReceiptAmt) OrElse (.OutstandingReceiptAmt < 0 AndAlso amountTendered < .OutstandingReceiptAmt)) Then
                            If amountTendered > 0 Then
                                change = amountTendered - receiptAmt
                            Else
                                change = (amountTendered - receiptAmt) * -1
                            End If

                        Else
                            change = Nothing
                            ' This also covers an exact or short payment and the no-sales-order
                            ' case, where the receipt amount simply mirrors tendered and change is
                            ' cleared.
                            receiptAmt = amountTendered
                        End If
                End Select


                ' Both fields are written back on every call, including when change is Nothing.
                .ChangeTextBox.Value = change
                .ReceiptAmtTextBox.Value = receiptAmt

                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

                Return New CustomMethodSuccess()

            End With
        End Function

    End Class
End Namespace
