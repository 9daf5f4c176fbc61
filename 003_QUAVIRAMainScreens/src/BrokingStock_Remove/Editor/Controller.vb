Namespace BrokingStock_Remove.Editor
  Public Class Controller

    ''' <summary>
    ''' Wires four field events to BusinessLogic handlers and never removes them. Configuration
    ''' creates the Controller only when none exists, so each handler is added once.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub

  End Class
End Namespace
