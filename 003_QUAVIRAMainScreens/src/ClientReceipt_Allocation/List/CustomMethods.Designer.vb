Imports CloudStreet.WinForms
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ClientReceipt_Allocation.List
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

    Friend Function Grid_GridDelete(ByVal row As DataRow) As ProcResult

        With _cfg.Fields
            Dim result As ProcResult

            result = Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.Delete(row.Field(Of Integer?)(Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID), row.Field(Of Integer?)(Silos.ClientReceiptReconciliation.Fields.SALESORDERID))

            If Not result.Success Then Return result

            result = Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(row.Field(Of Integer?)(Silos.ClientReceiptReconciliation.Fields.SALESORDERID))

            If Not result.Success Then Return result


            Return result

        End With

    End Function

End Class
End Namespace
