Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms

Namespace PurchaseOrderCreditLine.Editor
	''' <summary>
	''' The hand-written rules of the credit line editor: the line price follows the item price and
	''' quantity, and a line price typed in directly sets the item price back from it.
	''' </summary>
	Public Class CustomMethods
		Inherits Base.CustomMethods

		Private _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Line price = item price x quantity, left empty until both are given.
		''' </summary>
		Friend Function CalcCreditLinePrice(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				If .CreditItemPriceTextBox.Value Is Nothing OrElse .CreditItemQtyTextBox.Value Is Nothing Then
					.CreditLinePriceTextBox.Value = Nothing
				Else
					.CreditLinePriceTextBox.Value = Math.Round(CDec(.CreditItemPriceTextBox.Value) * CDec(.CreditItemQtyTextBox.Value), 2)
				End If
			End With

			Return New CustomMethodSuccess()
		End Function

		''' <summary>
		''' Item price = line price / quantity, when a quantity other than zero is given.
		''' </summary>
		Friend Function CreditLinePriceTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				If .CreditLinePriceTextBox.Value IsNot Nothing AndAlso .CreditItemQtyTextBox.Value IsNot Nothing AndAlso CDec(.CreditItemQtyTextBox.Value) <> 0D Then
					.CreditItemPriceTextBox.Value = Math.Round(CDec(.CreditLinePriceTextBox.Value) / CDec(.CreditItemQtyTextBox.Value), 4)
				End If
			End With

			Return New CustomMethodSuccess()
		End Function

	End Class
End Namespace
