' Connects the editor's controls to their BusinessLogic handlers. The Delete, Save and Cancel
' button clicks and TextChanged on the price, notes and WooCommerce voucher text boxes each go to
' a matching method. It reads Fields and BusinessLogic from the configuration, so both must
' already exist when it is constructed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Namespace SalesOrderLine_GiftVoucher.Editor
Public Class Controller

  Public Sub New(config As Configuration)

    With config

      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged

      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

      AddHandler .Fields.WooCommerceVoucherNoTextBox.TextChanged, AddressOf .BusinessLogic.WooCommerceVoucherNoTextBox_TextChanged

    End With

  End Sub

End Class
End Namespace
