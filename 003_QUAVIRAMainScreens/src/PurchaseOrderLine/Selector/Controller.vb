' Connects the selector's controls to BusinessLogic handlers when it is built.
' Configuration.Initialise constructs it after Fields and BusinessLogic exist.
Namespace PurchaseOrderLine.Selector
    Public Class Controller

        Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
                ' Enter in the search box runs the same reload as leaving it.
                AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With

        End Sub

    End Class
End Namespace
