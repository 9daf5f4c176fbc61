' Routes the editor's button clicks and price edits to BusinessLogic handlers. It needs Fields and
' BusinessLogic to exist beforehand, which Configuration.Initialise guarantees by creating them
' first.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons


Namespace ProductPrice.Editor

    Public Class Controller

#Region "Constructor"

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
            End With
        End Sub

#End Region
    End Class
End Namespace
