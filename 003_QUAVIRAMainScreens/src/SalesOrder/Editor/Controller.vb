' Connects the editor's control events to their handlers in BusinessLogic and holds no logic of
' its own. Its constructor reads the fields and business logic from the configuration, so both
' must be created before a Controller is.
Imports QUAVIRA.Main.Screens.SalesOrder.Editor

Namespace SalesOrder.Editor

    Public Class Controller

#Region "User Control Events "
        ''' <summary>
        ''' Controls all of the events for the screen
        '''   Only used to link events
        ''' </summary>
        Public Sub New(config As Configuration)

#Region "Control Events"
            ' Buttons are wired on Click, the two client selectors on TextChanged and the combo
            ' boxes on SelectedValueChanged. A new control needs a line here and a matching
            ' handler in BusinessLogic.
            With config
                '  Control Events
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                AddHandler .Fields.SaleByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.StockTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.SellingClientIDSelector.TextChanged, AddressOf .BusinessLogic.SellingClientIDSelector_TextChanged
                AddHandler .Fields.SellingClientIDSelector_Button.Click, AddressOf .BusinessLogic.SellingClientIDSelectorButton_Click
                AddHandler .Fields.DeliveryLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.DispatchLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.OrderContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderContactIDComboBox_SelectedValueChanged
                AddHandler .Fields.SaleLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleLocationIDComboBox_SelectedValueChanged
            End With
#End Region

        End Sub

#End Region

    End Class

End Namespace
