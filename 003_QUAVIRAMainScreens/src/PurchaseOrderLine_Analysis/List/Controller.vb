Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls

Namespace PurchaseOrderLine_Analysis.List
''' <summary>
''' Wires control events to BusinessLogic handlers. Every construction adds another set of handlers,
''' which is why Configuration builds it only once.
''' </summary>
Public Class Controller
	''' <summary>
	''' All work happens in this constructor. The class keeps no fields, and no handler added here
	''' is ever removed, so the wiring lasts as long as the controls do.
	''' </summary>
	Sub New(ByVal config As Configuration)

		' The delegates bind to the BusinessLogic instance that config holds right now, so
		' replacing config.BusinessLogic later would not redirect these events.
		With config

			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Collapse and expand are separate buttons with separate handlers rather than one
			' toggle.
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			' Only the purchase order number box also handles Leave, in addition to its change
			' event.
			AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
			AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
			' Pressing Enter in any filter control runs the same handler as the Filter button.
			AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
			' The selector's button is a separate control, so its Click is wired apart from the
			' selector's text changes.
			AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
			AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' Combo boxes report changes through SelectedValueChanged rather than TextChanged.
			AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.OrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderStatusIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.OrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

		End With

	End Sub

End Class
End Namespace
