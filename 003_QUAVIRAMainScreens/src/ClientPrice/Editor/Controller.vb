Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons

Namespace ClientPrice.Editor

	''' <summary>
	''' Connects the editor's save and cancel buttons, its client and product selectors with their
	''' buttons, and the item price box to handler methods on the configuration's business logic
	''' object, so that user actions on those controls run that object's methods.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Requires Fields and BusinessLogic to exist already. Each handler is attached once for
		''' each Controller instance.
		''' </summary>
		Sub New(config As Configuration)
			' Each delegate is bound to the BusinessLogic object that config holds at this moment,
			' so assigning a different object to config later does not redirect these handlers.
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
				AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
				AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
				AddHandler .Fields.ProductIDSelector.TextChanged, AddressOf .BusinessLogic.ProductIDSelector_TextChanged
				AddHandler .Fields.ProductIDSelector_Button.Click, AddressOf .BusinessLogic.ProductIDSelectorButton_Click
			End With
		End Sub

	End Class

End Namespace
