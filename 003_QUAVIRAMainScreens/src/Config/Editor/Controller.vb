' Connects the editor's control events to BusinessLogic handlers when it is constructed, and keeps
' no state of its own. Fields and BusinessLogic must already exist on the configuration, which
' Configuration.Initialise ensures by creating them before the Controller. Initialise builds a
' Controller only when none exists, so each handler is added once per configuration. Text boxes
' are hooked through TextChanged and date pickers through ValueChanged.
Namespace Config.Editor
Public Class Controller

    ''' <summary>
    ''' Handlers are attached with AddHandler and never removed here, so they live as long as the
    ''' controls and BusinessLogic.
    ''' </summary>
    Public Sub New(ByVal config As QUAVIRA.Main.Screens.Config.Editor.Configuration)

        With config

            'Main
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' The Cancel button goes to CancelButton_Click. ShowScreen also makes it the form's
            ' cancel button, so Escape reaches the same handler.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            'Controls
            AddHandler .Fields.BankDetailsTextTextBox.TextChanged, AddressOf .BusinessLogic.BankDetailsTextTextBox_TextChanged
            AddHandler .Fields.CompanyFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.CompanyFooterTextTextBox_TextChanged
            AddHandler .Fields.CriticalStockLevelPercentTextBox.TextChanged, AddressOf .BusinessLogic.CriticalStockLevelPercentTextBox_TextChanged
            AddHandler .Fields.CurrentDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CurrentDateTimeDateTimePicker_ValueChanged
            AddHandler .Fields.PurchaseOrderEmailCCTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderEmailCCTextBox_TextChanged
            AddHandler .Fields.RRPMarginTextBox.TextChanged, AddressOf .BusinessLogic.RRPMarginTextBox_TextChanged
            AddHandler .Fields.SageFromDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SageFromDateDatePicker_ValueChanged
            AddHandler .Fields.SageToDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SageToDateDatePicker_ValueChanged
            AddHandler .Fields.TestEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.TestEmailAddressTextBox_TextChanged
            AddHandler .Fields.WWAgencyBankDetailsTextTextBox.TextChanged, AddressOf .BusinessLogic.WWAgencyBankDetailsTextTextBox_TextChanged
            AddHandler .Fields.WWAgencyCompanyFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.WWAgencyCompanyFooterTextTextBox_TextChanged
        End With

    End Sub

End Class
End Namespace
