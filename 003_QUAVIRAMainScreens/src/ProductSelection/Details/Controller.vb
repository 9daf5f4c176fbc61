Namespace ProductSelection.Details
''' <summary>
''' Wires the product selection controls to their BusinessLogic handlers. It must be created after
''' Fields and BusinessLogic.
''' </summary>
Public Class Controller

  ''' <summary>
  ''' Handlers are attached here and never removed. Configuration.Initialise creates a Controller
  ''' only when none exists, so each handler is attached once per Configuration.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    With config
      AddHandler .Fields.AddProductSelectionButton.Click, AddressOf .BusinessLogic.ADDPRODUCTSELECTIONBUTTON_Click
      AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      ' The main Cancel button is wired to the handler named CancelButton_Click, not to one named
      ' after the button.
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      ' Every text change in these boxes and every toggle of the check box reaches BusinessLogic.
      AddHandler .Fields.ProductNameTextBox.TextChanged, AddressOf .BusinessLogic.ProductNameTextBox_TextChanged
      AddHandler .Fields.ShortTastingNoteTextBox.TextChanged, AddressOf .BusinessLogic.ShortTastingNoteTextBox_TextChanged
      AddHandler .Fields.LongTastingNoteTextBox.TextChanged, AddressOf .BusinessLogic.LongTastingNoteTextBox_TextChanged
      AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

      ' Five grid events are routed, including GridChanged and Leave, so edits and leaving the
      ' grid both reach BusinessLogic.
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
      AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
      AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
    End With
  End Sub

End Class
End Namespace
