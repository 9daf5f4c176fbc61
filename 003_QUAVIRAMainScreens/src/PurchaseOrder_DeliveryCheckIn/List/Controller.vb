' Connects control events in Fields to handler methods in BusinessLogic, all within the
' constructor, and keeps no state of its own. The Configuration passed in must already hold built
' Fields and BusinessLogic objects, because each AddHandler reads both. The Enter key in each
' filter control is routed to the same handler as the filter button, so pressing Enter applies the
' filters. The purchase order number text box and both date pickers also handle Leave, in addition
' to their change events.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.SimpleTypes.Enums
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Actions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Grids
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder_DeliveryCheckIn.List
Public Class Controller

		''' <summary>
		''' Each construction adds another set of handlers. Configuration creates a Controller only
		''' while its _controller field is Nothing.
		''' </summary>
		Public Sub New(config As Configuration)
			With config

				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				AddHandler .Fields.AddPurchaseOrder_DeliveryCheckInMultiButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDER_DELIVERYCHECKINMULTIBUTTON_Click

				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.DeliveryLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDFilterComboBox_SelectedValueChanged
				' Enter in a filter control calls FilterButton_Click, exactly as a click on the
				' filter button does.
				AddHandler .Fields.DeliveryLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
				AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
				AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
				' Leave handlers run when focus exits the control, separately from the TextChanged
				' and ValueChanged handlers.
				AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
				AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
				AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
				AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
				AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
				AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With
		End Sub

	End Class
End Namespace
