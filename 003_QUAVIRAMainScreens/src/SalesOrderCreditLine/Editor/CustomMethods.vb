' Keeps a sales order credit line editor consistent as the user edits it. It holds the item price,
' the quantity and three line totals (excluding VAT, VAT and including VAT) in step, and fills the
' rotation number list for bonded stock. Every method reads and writes the field set reached
' through the Configuration given to the constructor. Handlers return a success object, or an
' error that wraps a failed data-layer result. Delivery credits add or subtract the line figures
' directly, while other credit types derive them from the stored VAT rate, which counts as zero
' when missing.
Imports CloudStreet
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SalesOrderCreditLine.Editor
	Public Class CustomMethods : Inherits WinForms.Base.CustomMethods

#Region "Forms"

#Region "Boilerplate"

		''' <summary>
		''' Holds the shared field set that every handler reads and changes.
		''' </summary>
		Private _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Builds the rotation list and reselects the stored RotationNo, so the combo matches the
		''' line and stock type the record loaded with.
		''' </summary>
		Friend Function PostInitialise() As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				Return InitialiseRotationNoComboBox(.RotationNo)

			End With

		End Function

#End Region

		Friend Function CreditTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' A delivery credit is not tied to a sales order line, so the line is cleared and
				' the quantity is forced to 1.
				If .CreditTypeIDComboBox.SelectedValue = Global.QUAVIRA.Common.DAL.Constants.CreditType.Delivery Then
					.SalesOrderLineID = Nothing
					.SalesOrderLineIDSelector.Value = Nothing
					.CreditItemQtyTextBox.Value = 1
				End If

				If .CreditTypeIDComboBox.SelectedValue = Global.QUAVIRA.Common.DAL.Constants.CreditType.NotStockRelated Then
					' The lookup must give exactly one row; otherwise an error returns before any
					' field has been changed.
					Dim rslt = DataLayer.VATRate.Get(True, Nothing, True)
					If Not rslt.Success Then Return New Common.Structures.CustomMethodError(rslt, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrderCreditLine.Editor\CustomMethods.vb", "CreditTypeIDComboBox_SelectedValueChanged")
					If Not rslt.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(rslt, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrderCreditLine.Editor\CustomMethods.vb", "CreditTypeIDComboBox_SelectedValueChanged")

					.SalesOrderLineID = Nothing
					.SalesOrderLineIDSelector.Value = Nothing
					.CreditItemQtyTextBox.Value = 1
					' The rate is used as a fraction by the price formulas, e.g. 0.2 means 20%.
					.VATRate = rslt.Data.Rows(0).Field(Of Decimal?)(Common.DAL.Silos.VATRate.Fields.VATRATE)

				End If

			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

		Friend Function CreditLinePriceExcVATTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' For delivery the VAT amount is typed by hand, so the gross total is simply the
				' net total plus VAT.
				If .CreditTypeIDComboBox.SelectedValue = Global.QUAVIRA.Common.DAL.Constants.CreditType.Delivery Then
					.CreditLinePriceIncVATTextBox.Value = .CreditLinePriceExcVATTextBox.Value + .CreditLinePriceVATTextBox.Value
				Else
					' Example: net 100 at rate 0.2 gives gross 120 and VAT 20; the item price is
					' then recomputed from the new totals.
					.CreditLinePriceIncVATTextBox.Value = .CreditLinePriceExcVATTextBox.Value * (1 + .VATRate.GetValueOrDefault())
					.CreditLinePriceVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value - .CreditLinePriceExcVATTextBox.Value
				End If
				CalcCreditItemPrice()

			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

		Friend Function CreditLinePriceIncVATTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				If .CreditTypeIDComboBox.SelectedValue = Global.QUAVIRA.Common.DAL.Constants.CreditType.Delivery Then
					.CreditLinePriceExcVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value - .CreditLinePriceVATTextBox.Value
				Else
					' Example: gross 120 at rate 0.2 gives net 100 and VAT 20.
					.CreditLinePriceExcVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value / (1 + .VATRate.GetValueOrDefault())
					.CreditLinePriceVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value - .CreditLinePriceExcVATTextBox.Value
				End If
				CalcCreditItemPrice()

			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

		Friend Function CreditLinePriceVATTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' Editing the VAT amount only updates the gross total, whatever the credit type,
				' and leaves the item price alone.
				.CreditLinePriceIncVATTextBox.Value = .CreditLinePriceExcVATTextBox.Value + .CreditLinePriceVATTextBox.Value

			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

		Friend Function SalesOrderLineIDSelector_TextChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' A different sales order line can mean different rotations, so the list is
				' rebuilt with nothing preselected.
				Return InitialiseRotationNoComboBox(Nothing)

			End With

		End Function

		Friend Function RotationNoUnboundComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' Copies the chosen rotation text into the bound RotationNo field.
				.RotationNo = .RotationNoUnboundComboBox.SelectedText

			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

#End Region

		Private Function InitialiseRotationNoComboBox(rotationNo As String) As Common.Structures.ICustomMethodResult

			'# Stop re-entry from Custom Methods
			WinForms.Settings.WFSV.IsSuppressEvents = True
			' The Finally block clears the suppress flag on every exit, including the early error
			' return. Without it, events would stay suppressed screen-wide.
			Try

			With _cfg.Fields

				' Rotation numbers exist only for bonded stock on a chosen line. Any other case
				' loads an empty table, so entries left over from a previous line are cleared.
				If .SalesOrderLineID.HasValue AndAlso .StockTypeID = Global.QUAVIRA.Common.DAL.Constants.StockType.Bonded Then

					Dim rslt = DataLayer.BondedStockSaleSummary.Get(.DispatchLocationID, .SalesOrderLineID, True)
					If Not rslt.Success Then
						' On failure the list is emptied first, so stale rotations cannot stay
						' selectable.
						.RotationNoUnboundComboBox.Initialize(New DataTable,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO)
						Return New Common.Structures.CustomMethodError(rslt, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrderCreditLine.Editor\CustomMethods.vb", "InitialiseRotationNoComboBox")
					End If

					.RotationNoUnboundComboBox.Initialize(rslt.Data,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO)

					' Reselects the given rotation after the reload; Nothing leaves no selection.
					.RotationNoUnboundComboBox.SelectedText = rotationNo

				Else
					.RotationNoUnboundComboBox.Initialize(New DataTable,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO,
								Common.DAL.Silos.BondedStockSaleSummary.Fields.ROTATIONNO)
				End If

			End With

			Finally
			' Return Custom Methods to normal functioning
			WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try

			Return New Common.Structures.CustomMethodSuccess

		End Function

		''' <summary>
		''' Derives the line totals from item price × quantity. For delivery only the net total is
		''' set, and the VAT and gross totals are cleared.
		''' </summary>
		Friend Function CalcCreditLinePrice(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

			With _cfg.Fields

				If .CreditTypeIDComboBox.SelectedValue = Global.QUAVIRA.Common.DAL.Constants.CreditType.Delivery Then
					.CreditLinePriceExcVATTextBox.Value = .CreditItemPriceTextBox.Value * .CreditItemQtyTextBox.Value
					.CreditLinePriceVATTextBox.Value = Nothing
					.CreditLinePriceIncVATTextBox.Value = Nothing
				Else
					Dim vatRate As Decimal?
					vatRate = .VATRate.GetValueOrDefault()

					' When the item price includes VAT, the product is the gross total. Example:
					' price 12, quantity 5, rate 0.2 gives gross 60, net 50 and VAT 10.
					If .PriceHasVAT Then
						.CreditLinePriceIncVATTextBox.Value = .CreditItemPriceTextBox.Value * .CreditItemQtyTextBox.Value
						.CreditLinePriceExcVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value / (1 + vatRate)
						.CreditLinePriceVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value - .CreditLinePriceExcVATTextBox.Value
					Else
						.CreditLinePriceExcVATTextBox.Value = .CreditItemPriceTextBox.Value * .CreditItemQtyTextBox.Value
						.CreditLinePriceIncVATTextBox.Value = .CreditLinePriceExcVATTextBox.Value * (1 + vatRate)
						.CreditLinePriceVATTextBox.Value = .CreditLinePriceIncVATTextBox.Value - .CreditLinePriceExcVATTextBox.Value
					End If
				End If


			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

		''' <summary>
		''' Works the reverse of CalcCreditLinePrice: it divides the gross total (VAT-inclusive,
		''' non-delivery prices) or the net total by the quantity. A quantity of zero or less clears
		''' the price, which avoids dividing by zero.
		''' </summary>
		Private Sub CalcCreditItemPrice()

			With _cfg.Fields

				If .CreditItemQtyTextBox.Value > 0 Then
					If .PriceHasVAT AndAlso .CreditTypeIDComboBox.SelectedValue <> Global.QUAVIRA.Common.DAL.Constants.CreditType.Delivery Then
						.CreditItemPriceTextBox.Value = .CreditLinePriceIncVATTextBox.Value / .CreditItemQtyTextBox.Value
					Else
						.CreditItemPriceTextBox.Value = .CreditLinePriceExcVATTextBox.Value / .CreditItemQtyTextBox.Value
					End If
				Else
					.CreditItemPriceTextBox.Value = Nothing
				End If

			End With

		End Sub

	End Class


End Namespace
