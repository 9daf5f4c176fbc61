' Wires the selector's control events to BusinessLogic handlers once, at construction, so Fields
' and BusinessLogic must already be built on the configuration.
Namespace Client.Selector
Public Class Controller


#Region "Set Bindings"

#End Region

    Public Sub New(config As Configuration)

        With config
            ' -------------------- Grid Events --------------------
            AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
            ' Enter runs the same handler as leaving the box, so a search starts without moving
            ' focus.
            AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With
    End Sub

End Class
End Namespace
