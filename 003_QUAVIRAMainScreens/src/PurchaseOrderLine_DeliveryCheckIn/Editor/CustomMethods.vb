' Holds the screen-specific pre-save step that BusinessLogic.MainSaveButton_Click calls before the
' data binder saves. It reads the same Configuration fields and returns a success, cancel or error
' result, which the caller checks before saving.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Acts only for in-bond or duty-paid deliveries whose chosen stock location differs from
        ''' the default. The user must confirm, and any answer other than Yes returns a cancel
        ''' result before anything is written.
        ''' </summary>
        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                'If Inbound delivery, update Default Stock Location (if changed by the user)
                If (.InBondDelivery Or .IsDutyPaid) AndAlso .DeliveryStockLocationIDComboBox.SelectedValue <> _cfg.Fields.DefaultDeliveryStockLocationID Then
                    If MessageBoxHelper.ShowYesNo("Do you want to update the Default Stock Location for this Product and move all existing stock to this Location?") <> DialogResult.Yes Then
                        Return New CustomMethodCancel
                    End If

                    'Save/Move all Stock to new DefaultStockLocationID and update the Stock Target Record for the Product On Platform
                    Dim result = RENNONOR.DataLayer.StockTarget.Save(.DeliveryStockLocationIDComboBox.SelectedValue, .DeliveryLocationID, .StockTargetMaxQty, .StockTargetMinQty, .ProductID, .StockTargetID, True, .StockTargetRowVersionID)
                    ' A failed stock target save is wrapped in CustomMethodError with that result;
                    ' otherwise execution falls through to the success result.
                    If Not result.Success Then Return New CustomMethodError(result)
                End If
            End With

            Return New CustomMethodSuccess
        End Function

    End Class
End Namespace
