Namespace WineSearcherReport.List

''' <summary>
''' Holds no state: its constructor only subscribes the screen's controls to handlers on the
''' configuration's BusinessLogic.
''' </summary>
Public Class Controller

	''' <summary>
	''' Needs config.Fields and config.BusinessLogic already built, which Initialise does before it
	''' creates the Controller. Each AddHandler adds one subscription, so a second Controller over
	''' the same Fields would make every handler run twice.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			' The export button is the only control outside the filter panel that is wired here.
			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click


			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			' The clear, collapse and expand buttons each have their own handler. Only the Filter
			' button's handler is shared with other controls.
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
			' Pressing Enter in a filter combo runs the Filter button's handler, so Enter applies
			' the filters just as a click does. The other combos and the product selector below
			' follow the same pattern.
			AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' Each flag checkbox gets only a toggle handler, with no Enter shortcut to filtering.
			AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' The product selector is the only filter with three subscriptions: its text change,
			' its lookup button and Enter.
			AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
			AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
			AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' The two selling price checkboxes are wired separately, each to its own toggle
			' handler.
			AddHandler .Fields.HasSellingPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasSellingPriceFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.HasNoSellingPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoSellingPriceFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class

End Namespace
