' Connects the selector's control events to BusinessLogic handlers, so it must be built after
' Fields and BusinessLogic exist.
Namespace Client_WithAdd.Selector

  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
        ' Pressing Enter runs the same handler as validation, so a search starts without leaving
        ' the box.
        AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.Main_AddClientButton.Click, AddressOf .BusinessLogic.Main_AddClientButton_Click

      End With

    End Sub

  End Class

End Namespace
