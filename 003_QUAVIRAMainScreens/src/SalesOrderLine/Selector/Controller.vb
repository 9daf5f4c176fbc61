Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Main.DataStructures
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels

Namespace SalesOrderLine.Selector
''' <summary>
''' Connects the selector's controls to BusinessLogic handlers from its constructor and keeps no
''' state of its own.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' config's Fields and BusinessLogic must already exist, because both are read here.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
            ' Enter goes to the same handler as Validated, so a search can run without leaving the
            ' box.
            AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        End With
    End Sub

End Class
End Namespace
