Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Base

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
''' <summary>
''' Routes the editor's events from the controls in Fields to the matching handler methods on
''' BusinessLogic, so user actions reach that logic object directly.
''' </summary>
Public Class Controller
#Region "Subscriptions"
    ''' <summary>
    ''' Handlers are attached here and not removed in this class. Configuration creates one
    ''' Controller per instance, so each event is subscribed once.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        ' Fields and BusinessLogic must both be set on config before this runs; if either is
        ' Nothing, the wiring throws an exception.
        With config
            ' The save and cancel buttons are wired by Click, while the input fields below are
            ' wired by change events.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.DeliveryQtyTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryQtyTextBox_TextChanged
            AddHandler .Fields.DeliveryRotationNoTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryRotationNoTextBox_TextChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.FaultyQtyTextBox.TextChanged, AddressOf .BusinessLogic.FaultyQtyTextBox_TextChanged
            AddHandler .Fields.NonDeliveryQtyTextBox.TextChanged, AddressOf .BusinessLogic.NonDeliveryQtyTextBox_TextChanged
            AddHandler .Fields.RejectQtyTextBox.TextChanged, AddressOf .BusinessLogic.RejectQtyTextBox_TextChanged
            ' The stock location is tracked through SelectedValueChanged instead of TextChanged,
            ' so its handler reacts to a change of the selected value.
            AddHandler .Fields.DeliveryStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryStockLocationIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region

End Class
End Namespace
