Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework

Namespace Region.Editor
  ''' <summary>
  ''' The screen controller instantiates the <see cref="DataBinder"/> and the <see cref="BusinessLogic"/>.  It then
  ''' wires up the events to the correct methods.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Every handler lives on the BusinessLogic from the configuration. The parent and region type
    ''' boxes get none, since their values come from stored data rather than typing.
    ''' </summary>
    Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        
        AddHandler .Fields.RegionCodeTextBox.TextChanged, AddressOf .BusinessLogic.RegionCodeTextBox_TextChanged
        AddHandler .Fields.RegionNameTextBox.TextChanged, AddressOf .BusinessLogic.RegionNameTextBox_TextChanged
      End With
    End Sub
  End Class
End Namespace
