' Wires the Save, Cancel and notes-text events to their BusinessLogic handlers once, when
' Configuration.Initialise builds it.
Namespace ClientStatement_Process.Editor

  Public Class Controller

    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
      End With


    End Sub

  End Class


End Namespace
