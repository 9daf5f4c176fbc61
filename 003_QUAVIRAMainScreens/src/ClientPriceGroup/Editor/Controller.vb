' Connects the Save button, Cancel button and name text box events to their BusinessLogic
' handlers, so it must be built after Fields and BusinessLogic exist.
Namespace ClientPriceGroup.Editor

  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        'Handles of the fields/controls on the screen
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ClientPriceGroupNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientPriceGroupNameTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
