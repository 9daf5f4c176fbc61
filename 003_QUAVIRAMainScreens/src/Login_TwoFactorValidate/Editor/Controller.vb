Namespace Login_TwoFactorValidate.Editor

''' <summary>
''' Wires control events to BusinessLogic; built once per Configuration.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AccessCodeTextBox.TextChanged, AddressOf .BusinessLogic.AccessCodeTextBox_TextChanged
        End With

    End Sub

End Class

End Namespace
