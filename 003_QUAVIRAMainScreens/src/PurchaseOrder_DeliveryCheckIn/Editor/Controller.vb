' Wires the Save and Cancel button clicks to BusinessLogic handlers, so Fields and BusinessLogic
' must already exist, as Initialise ensures.
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrder_DeliveryCheckIn.Editor
Public Class Controller


#Region " Constructor "

  Sub New(config As Configuration)

    With config

      'Main Save Button
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

      'Main Cancel Button
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

    End With

  End Sub


#End Region

End Class
End Namespace
