' Wires the dialog's control events to BusinessLogic handlers in its constructor, so Fields and
' BusinessLogic must already exist on the configuration. Pressing Enter in the search box runs the
' same handler as leaving it.
Namespace Product.Selector

Public Class Controller

    Public Sub New(config As Configuration)

        With config

            AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
            AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        End With

    End Sub

End Class

End Namespace
