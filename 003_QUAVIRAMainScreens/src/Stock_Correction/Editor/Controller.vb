Namespace Stock_Correction.Editor
  ''' <summary>
  ''' Attaches the two TextChanged handlers and the two Click handlers once, at construction; it
  ''' reads config.Fields and config.BusinessLogic, so both must exist first.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.ActualQtyTextBox.TextChanged, AddressOf config.BusinessLogic.ActualQtyTextBox_TextChanged
      AddHandler config.Fields.NotesTextBox.TextChanged, AddressOf config.BusinessLogic.NotesTextBox_TextChanged
      AddHandler config.Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
      AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
    End Sub

  End Class
End Namespace
