' Routes the editor's control events to handler methods on the screen's BusinessLogic, so the
' controls hold no logic themselves. All wiring happens once, in the constructor, which reads
' config.Fields and config.BusinessLogic; Initialise therefore creates both before creating the
' Controller.
Option Explicit On
Option Infer Off
Option Strict On

Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes

Namespace SupplierQuote.Editor

Public Class Controller

    ' NOTE:
    ' This class links the Click/TextChanged/ToggleStateChanged/SelectedValueChanged events of the controls
    '   with the underlying methods (events) which actually contain the logic. 

#Region "Regions"

#Region "Constructor"

    Public Sub New(config As Configuration)

        With config

            '--------------------------------

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            ' ShowScreen also makes these buttons' controls the dialog's AcceptButton and
            ' CancelButton, tying them to Enter and Esc.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            '--------------------------------

            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            ' RefreshControls sets WFSV.IsSuppressEvents while it fills these controls, so its
            ' value changes happen under that flag.
            AddHandler .Fields.StockTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
            AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
            AddHandler .Fields.SupplierQuoteNameTextBox.TextChanged, AddressOf .BusinessLogic.SupplierQuoteNameTextBox_TextChanged

        End With

    End Sub

#End Region

#End Region

End Class

End Namespace
