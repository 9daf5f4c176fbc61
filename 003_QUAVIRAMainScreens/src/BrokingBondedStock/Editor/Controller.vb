' Connects the editor's controls to BusinessLogic. On construction it subscribes a BusinessLogic
' handler to the click of each main button and the client selector button, to text or selection
' changes of each input, and to validation of the rotation number box. The handlers are named
' methods of the shared BusinessLogic instance, and none is removed in this code.
Imports CloudStreet.WinForms.Base
Imports WinControls = CloudStreet.WinForms.Controls

Namespace BrokingBondedStock.Editor
Public Class Controller

    ''' <summary>
    ''' The resharper lamba/anon method recomendations result in very bad UI thread performance
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(config As Configuration)
        ' Requires config.Fields and config.BusinessLogic to be set already;
        ' Configuration.Initialise creates them before constructing this class, and does so only
        ' once per configuration.
        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_EditSalesOrderLine_RotationNoButton.Click, AddressOf .BusinessLogic.MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON_Click

            AddHandler .Fields.BatchSizeTextBox.TextChanged, AddressOf .BusinessLogic.BatchSizeTextBox_TextChanged
            AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
            AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
            AddHandler .Fields.CommissionExcVATTextBox.TextChanged, AddressOf .BusinessLogic.CommissionExcVATTextBox_TextChanged
            AddHandler .Fields.ItemPriceExcVATTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceExcVATTextBox_TextChanged
            AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
            AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
            ' The rotation number box gets two handlers: one fires on every text change and one
            ' fires after the box passes validation.
            AddHandler .Fields.RotationNoTextBox.TextChanged, AddressOf .BusinessLogic.RotationNoTextBox_TextChanged
            AddHandler .Fields.RotationNoTextBox.Validated, AddressOf .BusinessLogic.RotationNoTextBox_Validated


        End With
    End Sub

End Class
End Namespace
