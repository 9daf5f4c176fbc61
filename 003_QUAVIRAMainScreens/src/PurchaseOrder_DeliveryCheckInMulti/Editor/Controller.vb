' Connects the Save and Cancel buttons' Click events to BusinessLogic's handlers; Configuration
' creates BusinessLogic first so those handlers exist.
Option Explicit On
Option Infer Off



Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class Controller

    Public Sub New(config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With

    End Sub

End Class
End Namespace
