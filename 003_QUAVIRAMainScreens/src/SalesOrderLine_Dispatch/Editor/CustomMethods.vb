' Holds custom actions for the dispatch editor, built with the same Configuration as the business
' logic.
Imports CloudStreet
Imports CloudStreet.WinForms.Helpers.UserInteraction
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.DAL.Silos

Namespace SalesOrderLine_Dispatch.Editor

    Public Class CustomMethods
        Inherits WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Shows a fixed notice and always returns success, so this step never fails Main_PostSave.
        ''' </summary>
        Friend Function PurchaseOrder_DutyOnly(ByVal sender As System.Object, ByVal e As System.EventArgs) As ICustomMethodResult

            WinForms.Helpers.MessageBoxHelper.ShowOK(
                "A Purchase Order has been created for the duty payment on this Sales Order Item dispatch")

            Return New CustomMethodSuccess

        End Function

    End Class

End Namespace
