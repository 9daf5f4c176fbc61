' Wires the Save, Cancel, client selector text and selector button events to BusinessLogic
' handlers, so it must be built after Fields and BusinessLogic exist, as Initialise does.
Namespace ClientStatement.Editor
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
        AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
      End With
    End Sub

  End Class
End Namespace
