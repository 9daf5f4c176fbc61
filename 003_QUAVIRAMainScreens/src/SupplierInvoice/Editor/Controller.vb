' Wires the editor's button, text and date events to the matching BusinessLogic handlers. It also
' defines State, an immutable pair of Add and Edit flags.
Namespace SupplierInvoice.Editor

#Region " State "

  ''' <summary>
  ''' Both flags can be set only through the constructor, which writes the auto-property backing
  ''' fields.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean,
                   Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

  End Structure

#End Region

  Public Class Controller

    ''' <summary>
    ''' Expects config.Fields and config.BusinessLogic to exist already. Each construction adds its
    ''' handlers again, so only one Controller should exist per Configuration.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.InvoiceDateDatePicker.ValueChanged, AddressOf .BusinessLogic.InvoiceDateDatePicker_ValueChanged
        AddHandler .Fields.InvoiceNoTextBox.TextChanged, AddressOf .BusinessLogic.InvoiceNoTextBox_TextChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
        AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
        ' Both totals get TextChanged and Validated handlers, so they react to every keystroke and
        ' again when focus leaves the box.
        AddHandler .Fields.TotalExcVATTextBox.TextChanged, AddressOf .BusinessLogic.TotalExcVATTextBox_TextChanged
        AddHandler .Fields.TotalExcVATTextBox.Validated, AddressOf .BusinessLogic.TotalExcVATTextBox_Validated
        AddHandler .Fields.TotalVATTextBox.TextChanged, AddressOf .BusinessLogic.TotalVATTextBox_TextChanged
        AddHandler .Fields.TotalVATTextBox.Validated, AddressOf .BusinessLogic.TotalVATTextBox_Validated
      End With
    End Sub

  End Class

End Namespace
