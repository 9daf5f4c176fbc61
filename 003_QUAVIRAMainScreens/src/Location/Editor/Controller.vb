' Connects each control on the location editor to its handler in BusinessLogic when a Controller
' is constructed, so clicks, text changes, toggles and selection changes all run through
' BusinessLogic. It keeps no state and removes no handlers. It needs Fields and BusinessLogic to
' be built on the configuration already, which Initialise ensures by creating them first.
Namespace Location.Editor

Public Class Controller

#Region " Methods "

    ''' <summary>
    ''' Handlers are added once for each Controller. Initialise builds a Controller only when none
    ''' exists, so each event gets each of these handlers once.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            'Events/handlers for Widgets on Screen
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AddressTextTextBox.TextChanged, AddressOf .BusinessLogic.AddressTextTextBox_TextChanged
            AddHandler .Fields.ContactTextTextBox.TextChanged, AddressOf .BusinessLogic.ContactTextTextBox_TextChanged
            AddHandler .Fields.DepartmentCodeTextBox.TextChanged, AddressOf .BusinessLogic.DepartmentCodeTextBox_TextChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.LocationNameTextBox.TextChanged, AddressOf .BusinessLogic.LocationNameTextBox_TextChanged
            AddHandler .Fields.LocationTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.RemoteServerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RemoteServerIDComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
            AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
            AddHandler .Fields.DefaultStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultStockLocationIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region

End Class

End Namespace
