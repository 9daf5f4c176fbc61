Namespace Address_SalesOrderDelivery.Editor
''' <summary>
''' Connects control events to BusinessLogic handlers. Configuration creates a Controller only when
''' none exists, so the events are wired once.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Each AddHandler call adds a further delegate, so building a second Controller on the same
    ''' configuration would make every handler below run twice per event.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' AddressOf binds each delegate to the BusinessLogic instance held at this moment, so
        ' replacing config.BusinessLogic later does not redirect these events.
        With config
            ' The delete button carries the caption Clear, so this handler serves the Clear
            ' action.
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            ' Save and Cancel go to separate handlers, so any difference between them lies
            ' entirely in BusinessLogic.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click

				' Every address field, postcode included, reports its edits to its own
				' BusinessLogic handler rather than to a shared one.
				AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
				AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
				AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
				AddHandler .Fields.CountryTextBox.TextChanged, AddressOf .BusinessLogic.CountryTextBox_TextChanged
				AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
				' The three check boxes are wired on ToggleStateChanged, so their handlers follow
				' the toggle state rather than a click.
				AddHandler .Fields.IsMainDeliveryAddressCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMainDeliveryAddressCheckBox_ToggleStateChanged
				AddHandler .Fields.IsMainInvoiceAddressCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMainInvoiceAddressCheckBox_ToggleStateChanged
				AddHandler .Fields.PostcodeTextBox.TextChanged, AddressOf .BusinessLogic.PostcodeTextBox_TextChanged
				AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
				AddHandler .Fields.IsClientAddressUpdateCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsClientAddressUpdateCheckBox_ToggleStateChanged

		End With
    End Sub
End Class
End Namespace
