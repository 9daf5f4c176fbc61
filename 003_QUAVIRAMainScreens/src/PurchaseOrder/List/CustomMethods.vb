' Turns F2 on the purchase order list into an add-purchase-order click, but only when the add
' button's permission is Full; other keys are ignored.
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrder.List
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Friend Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            With _cfg.Fields
                Select Case e.KeyCode
                    Case Keys.F2
                        If .AddPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            ' The click handler is called directly with Nothing for sender and
                            ' event args, since no real button click occurred.
                            _cfg.BusinessLogic.ADDPURCHASEORDERBUTTON_Click(Nothing, Nothing)
                        Else : Return
                        End If
                End Select
            End With

        End Sub


    End Class
End Namespace
