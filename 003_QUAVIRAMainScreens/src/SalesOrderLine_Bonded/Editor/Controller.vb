Namespace SalesOrderLine_Bonded.Editor

    ''' <summary>
    ''' Wires control events to BusinessLogic handlers in its constructor. No handler is ever
    ''' removed, so one instance per Configuration avoids duplicate calls, which Initialise's null
    ''' check ensures.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Every subscription reads Fields and BusinessLogic from config, so both must be set
        ''' before construction, or the first AddHandler throws a NullReferenceException. AddressOf
        ''' binds each handler to the BusinessLogic instance current at this moment, so assigning a
        ''' new BusinessLogic to config afterwards leaves events calling the old one.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                '-Control Buttons

                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' The buttons subscribe only to Click; this constructor ties no text or validation
                ' event to save, delete or cancel.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditPurchaseOrderLine_RotationNoButton.Click, AddressOf .BusinessLogic.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click

                '-User editable DataBound controls

                AddHandler .Fields.BatchQtyTextBox.TextChanged, AddressOf .BusinessLogic.BatchQtyTextBox_TextChanged
                ' Each editable numeric box gets a pair: TextChanged runs on every edit, including
                ' text set by code, while Validated runs only after focus leaves the box and its
                ' Validating step is not cancelled, so work tied to a finished value belongs in
                ' the Validated handler.
                AddHandler .Fields.BatchQtyTextBox.Validated, AddressOf .BusinessLogic.BatchQtyTextBox_Validated
                AddHandler .Fields.BatchSizeTextBox.TextChanged, AddressOf .BusinessLogic.BatchSizeTextBox_TextChanged
                AddHandler .Fields.BatchSizeTextBox.Validated, AddressOf .BusinessLogic.BatchSizeTextBox_Validated
                ' Delivery rotation number, notes and requested quantity react to text changes
                ' only and have no Validated handler.
                AddHandler .Fields.DeliveryRotationNoTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryRotationNoTextBox_TextChanged
                AddHandler .Fields.ExtraQtyTextBox.TextChanged, AddressOf .BusinessLogic.ExtraQtyTextBox_TextChanged
                AddHandler .Fields.ExtraQtyTextBox.Validated, AddressOf .BusinessLogic.ExtraQtyTextBox_Validated
                AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
                AddHandler .Fields.ItemPriceTextBox.Validated, AddressOf .BusinessLogic.ItemPriceTextBox_Validated
                AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
                AddHandler .Fields.ItemQtyTextBox.Validated, AddressOf .BusinessLogic.ItemQtyTextBox_Validated
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.RequestedQtyTextBox.TextChanged, AddressOf .BusinessLogic.RequestedQtyTextBox_TextChanged

                '-Readonly controls
                AddHandler .Fields.DiscPercentTextBox.TextChanged, AddressOf .BusinessLogic.DiscPercentTextBox_TextChanged
                ' Though grouped as read-only, the discount percent box is wired like the editable
                ' numeric boxes; TextChanged still fires when code changes its text, and Validated
                ' fires if the box gains and then loses focus.
                AddHandler .Fields.DiscPercentTextBox.Validated, AddressOf .BusinessLogic.DiscPercentTextBox_Validated

                'hidden
                AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
