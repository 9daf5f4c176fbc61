' Controller links the dialog's controls to BusinessLogic. In its constructor it attaches the
' save, cancel, supplier selector, both checkbox and comm type handlers. It reads config.Fields
' and config.BusinessLogic, so both must exist before it is built. Configuration.Initialise meets
' this and creates it at most once per instance.
Option Strict Off

Namespace PurchaseOrder_Process.Editor

  Public Class Controller

    Public Sub New(config As Configuration)

      With config
        ' The Enter and Escape keys reach these same two handlers through the form's AcceptButton
        ' and CancelButton set in ShowScreen.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.DutyOnlySupplierIDSelector.TextChanged, AddressOf .BusinessLogic.DutyOnlySupplierIDSelector_TextChanged
        AddHandler .Fields.DutyOnlySupplierIDSelector_Button.Click, AddressOf .BusinessLogic.DutyOnlySupplierIDSelectorButton_Click
        AddHandler .Fields.IsConfirmCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsConfirmCheckBox_ToggleStateChanged
        AddHandler .Fields.SendPurchaseOrderCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.SendPurchaseOrderCheckBox_ToggleStateChanged
        AddHandler .Fields.CommTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CommTypeIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace
