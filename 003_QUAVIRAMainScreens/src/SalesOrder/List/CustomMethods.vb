' Turns F2 and F4 key presses on the sales order list into calls to the business logic's button
' handlers. Each call goes ahead only when the matching button's current permission is Execute.
Imports CloudStreet.WinForms

Namespace SalesOrder.List

  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Other keys fall through with no action. The handlers receive Nothing for sender and
    ''' arguments, and e is left unchanged.
    ''' </summary>
    Friend Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      With _cfg.Fields

        Select Case e.KeyCode

          Case Keys.F2 'Add New Sales Order
            If .AddSalesOrderButton.ControlPermissions.CurrentPermissionType _
              = Security.PermissionType.Execute Then
              _cfg.BusinessLogic.ADDSALESORDERBUTTON_Click(Nothing, Nothing)
            End If

          Case Keys.F4 'Generate Sales Orders
            If .AddSalesOrder_GenerateButton.ControlPermissions.CurrentPermissionType _
              = Security.PermissionType.Execute Then
              _cfg.BusinessLogic.ADDSALESORDER_GENERATEBUTTON_Click(Nothing, Nothing)
            End If


        End Select

      End With

    End Sub

  End Class

End Namespace
