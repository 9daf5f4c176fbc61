' Wires the screen's controls to the BusinessLogic handlers, and must be built after Fields and
' BusinessLogic exist. Both the search box's Validated event and its Enter key are routed to the
' same requery handler.
Namespace PurchaseOrderLine_RotationNo.Selector

Public Class Controller

#Region "Constructors"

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

#End Region

End Class

End Namespace
