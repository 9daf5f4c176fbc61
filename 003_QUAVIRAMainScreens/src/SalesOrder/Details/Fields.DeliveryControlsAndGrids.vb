' Holds, as auto-implemented properties, references to the delivery, message, audit-text and grid
' controls of the sales order details screen, within a partial Fields class that implements
' IFields. No code here reads, writes or wires these properties. Each one holds Nothing until a
' control is assigned, so any code that uses them must assign them first. Most controls are paired
' with a label property that has the same name plus the _Label suffix. CalcDeliveryCostTextBox and
' the five grids have no such pair.
Namespace SalesOrder.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Unlike most controls here, this box has no companion _Label property. Its Decimal type
    ''' argument, shared with OverrideDeliveryCostTextBox, is not nullable, while the dispatch date
    ''' box below uses DateTime? instead.
    ''' </summary>
    Public Property CalcDeliveryCostTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property DeliveryFirstNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryFirstNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryLastNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryLastNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryMethodIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The combo boxes in this class have names ending in ID, while DeliveryMethodTextTextBox,
    ''' DeliveryAddressTextTextBox and DeliveryContactNameTextBox are separate free-text controls.
    ''' Nothing in this class links a combo selection to any of those text boxes.
    ''' </summary>
    Public Property DeliveryMethodIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property GiftMsgTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property GiftMsgTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property LastDispatchDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The nullable DateTime? type argument lets this box carry no date at all, which a plain
    ''' DateTime could not express. ScheduledDispatchDateDatePicker is a different control type and
    ''' takes no type argument.
    ''' </summary>
    Public Property LastDispatchDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
    Public Property OverrideDeliveryCostTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property OverrideDeliveryCostTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property PersonalMsgTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PersonalMsgTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PickListMsgTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PickListMsgTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PreferredDeliveryDayTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PreferredDeliveryDayTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ScheduledDispatchDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ScheduledDispatchDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DeliveryAddressIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryAddressIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DeliveryContactIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CustomerPurchaseRefTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CustomerPurchaseRefTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryAddressTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryAddressTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryContactNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryContactNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryContactPhoneTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryContactPhoneTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryInstructionsTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryInstructionsTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryMethodTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryMethodTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DeliveryPointNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryPointNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' These four audit boxes, like the message boxes above, are plain NonMaskedTextBox controls,
    ''' so they carry text rather than typed date or numeric values.
    ''' </summary>
    Public Property AddedTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property AddedTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CancelledTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CancelledTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ConfirmedTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ConfirmedTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property LastUpdatedTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property LastUpdatedTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' All five grids share the one Grid type. Unlike the field controls, none of them has a _Label
    ''' property, and like every property here each starts as Nothing.
    ''' </summary>
    Public Property SalesOrderLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property SalesOrderCreditLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property SalesOrderLine_VCISGrid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property ClientReceiptReconciliationGrid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property SalesOrderLine_DispatchGrid As CloudStreet.WinForms.Controls.Grids.Grid

End Class
End Namespace
