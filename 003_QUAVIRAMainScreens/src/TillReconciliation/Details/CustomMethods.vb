' Recalculates the derived balances on the till reconciliation screen and colours the three
' write-off fields. CalculateCashBalances chooses which figures to recompute from the control that
' raised the change. A Nothing sender recomputes everything, and both PostInitialise and
' Main_PostSave use that path. Every figure goes through CalculateField, which computes lhs minus
' rhs, then subtracts an optional debit and adds an optional credit. Order matters: the cash
' expected balance is worked out before SetCashBalances reads it for the cash write-off.
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Framework
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Settings

Namespace TillReconciliation.Details
  Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      Me._cfg = config
    End Sub

    ''' <summary>
    ''' Passing Nothing runs the full recalculation, so every derived field and colour is set when
    ''' the screen first loads.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult

      CalculateCashBalances(Nothing, Nothing)

      Return New CustomMethodSuccess

    End Function

    ''' <summary>
    ''' Recomputes everything after a save so the derived fields match the stored inputs.
    ''' </summary>
    Friend Function Main_PostSave(sender As Object, e As EventArgs, Optional isTabSuccess As Boolean = True) As ICustomMethodResult
      CalculateCashBalances(Nothing, Nothing)
      Return New CustomMethodSuccess

    End Function

    Friend Function CalculateCashBalances(sender As Object, e As EventArgs) As ICustomMethodResult
      ' The flag is set while the fields are rewritten and cleared after the colours are applied.
      WFSV.IsSuppressEvents = True
      With Me._cfg.Fields
        ' The CashSpent branch recomputes the expected balance before SetCashBalances. The cash
        ' write-off reads that expected balance, so reversing the order would use a stale value.
        If sender Is .CashSpentTextBox Then
          Me.CalculateField(.CashExpectedBalanceTextBox, .CashOpeningBalanceTextBox, .CashSpentTextBox, Nothing, .CashReceiptsTextBox)
          Me.SetCashBalances()
        ElseIf sender Is .CashActualBalanceTextBox Then
          Me.SetCashBalances()
        ElseIf sender Is .CardsActualBalanceTextBox Then
          Me.CalculateField(.CardsWriteOffTextBox, .CardsActualBalanceTextBox, .CardExpectedBalanceTextBox)
        ElseIf sender Is .ChequesActualBalanceTextBox Then
          ' A change to the cheques actual balance affects both the cheque write-off and the
          ' cheque float, so both are recomputed.
          Me.CalculateField(.ChequesWriteOffTextBox, .ChequesActualBalanceTextBox, .ChequesExpectedBalanceTextBox)
          Me.CalculateField(.ChequesFloatBalanceTextBox, .ChequesActualBalanceTextBox, .ChequesBankedTextBox)
        ElseIf sender Is .ChequesBankedTextBox Then
          Me.CalculateField(.ChequesFloatBalanceTextBox, .ChequesActualBalanceTextBox, .ChequesBankedTextBox)
        ElseIf sender Is .CashBankedTextBox Then
          Me.SetCashBalances()
        ElseIf sender Is .CashToSafeTextBox Then
          Me.SetCashBalances()
        ElseIf sender Is .CashFromSafeTextBox Then
          Me.SetCashBalances()
        ElseIf sender Is Nothing Then
          ' The full path covers the cash expected balance, the cheque float, the card write-off,
          ' the cheque write-off and all cash balances. The expected balance again comes first.
          Me.CalculateField(.CashExpectedBalanceTextBox, .CashOpeningBalanceTextBox, .CashSpentTextBox, Nothing, .CashReceiptsTextBox)
          Me.CalculateField(.ChequesFloatBalanceTextBox, .ChequesActualBalanceTextBox, .ChequesBankedTextBox)
          Me.CalculateField(.CardsWriteOffTextBox, .CardsActualBalanceTextBox, .CardExpectedBalanceTextBox)
          Me.CalculateField(.ChequesWriteOffTextBox, .ChequesActualBalanceTextBox, .ChequesExpectedBalanceTextBox)
          Me.SetCashBalances()
        End If

        ' Colours are applied on every path, including when the sender matches none of the
        ' branches.
        SetFieldColour(.CashWriteOffTextBox)
        SetFieldColour(.CardsWriteOffTextBox)
        SetFieldColour(.ChequesWriteOffTextBox)

      End With
      WFSV.IsSuppressEvents = False

      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Recomputes the safe float, the cash write-off and the cash float. Example float: actual 200,
    ''' banked 150, to safe 20 and from safe 10 give 200 − 150 − 20 + 10 = 40.
    ''' </summary>
    Private Sub SetCashBalances()
      With Me._cfg.Fields
        Me.CalculateField(.SafeFloatBalanceTextBox, .SafeOpeningBalanceTextBox, .CashFromSafeTextBox, Nothing, .CashToSafeTextBox)
        Me.CalculateField(.CashWriteOffTextBox, .CashActualBalanceTextBox, .CashExpectedBalanceTextBox)
        Me.CalculateField(.CashFloatBalanceTextBox, .CashActualBalanceTextBox, .CashBankedTextBox, .CashToSafeTextBox, .CashFromSafeTextBox)
      End With
    End Sub

    ''' <summary>
    ''' Computes lhs − rhs − additionalDebit + credit and writes the result to targetField. An empty
    ''' lhs or rhs counts as 0, and a missing or empty debit or credit is skipped. For example,
    ''' opening 100, spent 30 and receipts 20 give an expected balance of 90.
    ''' </summary>
    Private Sub CalculateField(targetField As MaskedNumericTextBox(Of Decimal), lhs As MaskedNumericTextBox(Of Decimal), rhs As MaskedNumericTextBox(Of Decimal), Optional additionalDebit As MaskedNumericTextBox(Of Decimal) = Nothing, Optional credit As MaskedNumericTextBox(Of Decimal) = Nothing)
      Dim lhsValue As Decimal = If(lhs.Value, 0D)
      Dim rhsValue As Decimal = If(rhs.Value, 0D)

      targetField.Value = lhsValue - rhsValue

      ' The debit is applied only when its control is passed, holds a value and that value does
      ' not render as an empty string.
      If additionalDebit Is Nothing = False AndAlso additionalDebit.Value Is Nothing = False Then
        If additionalDebit.Value.ToString <> "" Then
          targetField.Value = (targetField.Value - additionalDebit.Value)
        End If
      End If
      If credit Is Nothing = False AndAlso credit.Value Is Nothing = False Then
        If credit.Value.ToString <> "" Then
          targetField.Value = (targetField.Value + credit.Value)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Picks the read-only back colour from the value. An empty value uses traffic-light index 12,
    ''' a negative value index 3, a positive value index 2 and zero index 1.
    ''' </summary>
    Private Sub SetFieldColour(targetField As MaskedNumericTextBox(Of Decimal))
      If targetField.Value Is Nothing OrElse (targetField.Value IsNot Nothing AndAlso targetField.Value.ToString = "") Then
        targetField.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
      ElseIf targetField.Value < 0 Then
        targetField.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(3)
      ElseIf targetField.Value > 0 Then
        targetField.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(2)
      ElseIf targetField.Value = 0 Then
        targetField.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(1)
      End If
      ' The permission type is reapplied after the colour has changed.
      targetField.ControlPermissions.ApplyPermissionType()
    End Sub

  End Class
End Namespace
