' Handles two events of the editor that returns stock against a purchase order line, using the
' controls held in the shared configuration. After the rotation-number selector closes, it copies
' the chosen number into the form. Before saving, it runs a data-layer warning check and asks the
' user to confirm.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers

Namespace PurchaseOrderLine_StockReturn.Editor
	Public Class CustomMethods
		Inherits Base.CustomMethods

		Private _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As PurchaseOrderLine_RotationNo.Selector.Fields) As ICustomMethodResult
			With _cfg.Fields
				' A selection without a line ID clears the text box, so a number from an earlier
				' pick does not remain.
				If dialogFields.PurchaseOrderLineID.HasValue Then .RotationNoTextBox.Value = dialogFields.RotationNo Else .RotationNoTextBox.Value = Nothing
			End With

			Return New CustomMethodSuccess()
		End Function

		Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				Dim warningText As String = ""

				Dim warningResult = RENNONOR.DataLayer.Movement_PurchaseStockReturn_Warning.Execute(.PurchaseOrderLineID, .ReturnQtyTextBox.Value, .RotationNoTextBox.Value)
				' Only a non-validation failure aborts the save. A validation failure becomes
				' warning text under the question, and the user may still confirm.
				If Not warningResult.Success AndAlso warningResult.IsNotValidation Then Return New CustomMethodError(warningResult)
				If Not warningResult.Success Then warningText = vbCrLf & vbCrLf & warningResult.ErrorMessage

				Return If(MessageBoxHelper.ShowYesNo($"Are you sure you want to confirm this Stock Item return?{warningText}") = DialogResult.Yes, CType(New CustomMethodSuccess(), ICustomMethodResult), New CustomMethodCancel())
			End With
		End Function

	End Class
End Namespace
