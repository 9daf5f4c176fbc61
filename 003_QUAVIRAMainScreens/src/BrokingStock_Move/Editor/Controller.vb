Imports CloudStreet.WinForms.Screen.Controller
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Screen

Namespace BrokingStock_Move.Editor
	''' <summary>
	''' Handles all the special GUI linking such as event handlers.
	''' </summary>
	''' <remarks></remarks>
	Public Class Controller

		''' <summary>
		''' Instantiates a controller based on the given configuration information.
		''' </summary>
		''' <param name="config"></param>
		''' <remark>Since only one instance of the editor is allowed per configuration, this controller exists for the lifecycle of the editor.
		''' This also means storing state information is possible in this controller.</remark>
		Public Sub New(ByVal config As Configuration)
			' Each handler is added once here and never removed. A second controller built on the
			' same configuration would therefore make every one of these events run its handler
			' twice.
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
				AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
				AddHandler .Fields.ToStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToStockLocationIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class
End Namespace
