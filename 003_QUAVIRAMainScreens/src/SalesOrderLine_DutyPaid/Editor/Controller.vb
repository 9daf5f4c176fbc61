' Connects the editor's buttons, text boxes and product combo box to their BusinessLogic handlers
' when it is built, and keeps no state of its own.
Namespace SalesOrderLine_DutyPaid.Editor
Public Class Controller
    ''' <summary>
    ''' Requires config.Fields and config.BusinessLogic to exist already. Each construction adds the
    ''' handlers again, so a second Controller on the same fields would make every handler fire
    ''' twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_EditPurchaseOrderLine_RotationNoButton.Click, AddressOf .BusinessLogic.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click
            ' Quantity, discount and item price boxes also handle Validated, which fires after
            ' focus leaves a valid entry. The rotation number, notes and requested quantity boxes
            ' get only TextChanged.
            AddHandler .Fields.BatchQtyTextBox.TextChanged, AddressOf .BusinessLogic.BatchQtyTextBox_TextChanged
            AddHandler .Fields.BatchQtyTextBox.Validated, AddressOf .BusinessLogic.BatchQtyTextBox_Validated
            AddHandler .Fields.DiscPercentTextBox.TextChanged, AddressOf .BusinessLogic.DiscPercentTextBox_TextChanged
            AddHandler .Fields.DiscPercentTextBox.Validated, AddressOf .BusinessLogic.DiscPercentTextBox_Validated
            AddHandler .Fields.DispatchRotationNoTextBox.TextChanged, AddressOf .BusinessLogic.DispatchRotationNoTextBox_TextChanged
            AddHandler .Fields.ExtraQtyTextBox.TextChanged, AddressOf .BusinessLogic.ExtraQtyTextBox_TextChanged
            AddHandler .Fields.ExtraQtyTextBox.Validated, AddressOf .BusinessLogic.ExtraQtyTextBox_Validated
            AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
            AddHandler .Fields.ItemPriceTextBox.Validated, AddressOf .BusinessLogic.ItemPriceTextBox_Validated
            AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
            AddHandler .Fields.ItemQtyTextBox.Validated, AddressOf .BusinessLogic.ItemQtyTextBox_Validated
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.RequestedQtyTextBox.TextChanged, AddressOf .BusinessLogic.RequestedQtyTextBox_TextChanged
            ' The product combo box reacts to a change of selected value rather than to typed
            ' text.
            AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
