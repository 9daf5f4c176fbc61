Namespace Producer.Editor
  ''' <summary>
  ''' Wires the producer dialog controls to their BusinessLogic handlers.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Attaches each button click and field change to its BusinessLogic handler. The constructor
    ''' reads config.Fields and config.BusinessLogic, so both must exist before it runs, as
    ''' Initialise ensures. The keyboard shortcuts call the same handlers by a separate route.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.ProducerNameTextBox.TextChanged, AddressOf .BusinessLogic.ProducerNameTextBox_TextChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
      End With
    End Sub

  End Class
End Namespace
