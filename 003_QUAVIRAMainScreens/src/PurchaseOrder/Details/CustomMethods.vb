' Maps function keys on the purchase order details screen to tab switches and button actions.
' Before acting, each key checks that its tab is enabled or that the button's current permission
' is Full. It then calls the matching click handler on the configuration's BusinessLogic with
' Nothing for both sender and event arguments. F3 and F4 select their tab first and trigger the
' add action only afterwards. Keys with no case, including F5, do nothing.
Imports CloudStreet.WinForms.Base

Namespace PurchaseOrder.Details
Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods

#Region "Vars"
    ''' <summary>
    ''' Configuration giving access to the screen's fields and business logic; it is set by the
    ''' constructor.
    ''' </summary>
    Private _cfg As Configuration

#End Region

#Region "Methods"

#Region "Internal"
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Sub KeyDown(e As KeyEventArgs)
        With _cfg.Fields
            Select Case e.KeyCode
                Case Keys.F1
                    ' F1 only switches tabs and calls no business logic.
                    If .Tabs.IsTabEnabled ("Main") Then
                        .Tabs.SelectTab ("Main")
                    End If

                Case Keys.F2
                    If .AddPurchaseOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full Then
                        _cfg.BusinessLogic.ADDPURCHASEORDERBUTTON_Click (Nothing, Nothing)
                    End If

                Case Keys.F3
                    If .Tabs.IsTabEnabled ("PurchaseOrderLine") Then
                        .Tabs.SelectTab ("PurchaseOrderLine")
                        ' The add action runs only when its tab was enabled and selected. A
                        ' disabled tab skips the permission check and the click entirely.
                        If .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full Then
                            _cfg.BusinessLogic.PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON_Click (Nothing, Nothing)
                        End If
                    End If

                Case Keys.F4
                    If .Tabs.IsTabEnabled ("PurchaseOrderCreditLine") Then
                        .Tabs.SelectTab ("PurchaseOrderCreditLine")
                        If .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full Then
                            _cfg.BusinessLogic.PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON_Click (Nothing, Nothing)
                        End If
                    End If

                Case Keys.F6
                    ' F6 cancels the order under the same Full-permission rule that F2 uses for
                    ' adding.
                    If .CancelPurchaseOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full Then
                        _cfg.BusinessLogic.CancelPurchaseOrderButton_Click (Nothing, Nothing)
                    End If

            End Select
        End With
    End Sub
#End Region

#End Region

End Class
End Namespace
