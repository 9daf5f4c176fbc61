' Subscribes the BusinessLogic handlers to the Save and Cancel clicks and to combobox changes, so
' Configuration must create Fields and BusinessLogic before this class.
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Base

Namespace DBUser_CurrentLocation.Editor
  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.CurrentLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrentLocationIDComboBox_SelectedValueChanged
      End With

    End Sub

  End Class

End Namespace
