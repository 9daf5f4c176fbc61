' Connects the controls of the product flag list screen to handler methods on the screen's
' business logic object, so that actions in the grid, the save and cancel buttons and the filter
' panel are all handled there. The controls come from the configuration's Fields and the handlers
' from its BusinessLogic, both read once through the one configuration object passed to the
' constructor. The controller stores neither afterwards. Each delegate binds to the BusinessLogic
' instance present at construction, so replacing that object later does not redirect any event
' wired here.
Namespace Product_Flag.List
	''' <summary>
	''' The class has no fields. After the constructor finishes, the subscriptions live on in the
	''' controls' event delegate lists, so discarding the controller does not unwire anything.
	''' </summary>
	Public Class Controller

#Region "Constructor"

		''' <summary>
		''' Each call adds fresh subscriptions, so building two controllers on the same
		''' configuration makes every handler run twice per event. If config, Fields, BusinessLogic
		''' or any control is Nothing, AddHandler throws NullReferenceException partway through, and
		''' the events registered before that point stay wired.
		''' </summary>
		Public Sub New(config As QUAVIRA.Main.Screens.Product_Flag.List.Configuration)

			' Each AddressOf captures the current .BusinessLogic object as the delegate target at
			' this moment, not the property itself.
			With config

				'----------------------------------------------------------
				' Register event handlers to Screen Level controls. 
				'----------------------------------------------------------
				Addhandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
				' Each event here gets exactly one handler from this constructor, so reordering
				' these registrations does not change which handler runs for any event.
				AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


				'Register Grid events.
				'----------------------
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
				' Leave is raised when focus moves off the grid, which gives BusinessLogic a hook
				' that is separate from the save and cancel buttons.
				AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
				AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
				AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				'Register Filter Panel main button events.
				'-------------------------------------------
				Addhandler .Fields.FilterPanelFilterButton.Click, Addressof .BusinessLogic.FilterButton_Click
				' The four panel buttons each get their own handler. FilterButton_Click is also
				' reused below as the Enter-key handler for most filter inputs.
				Addhandler .Fields.FilterPanelClearButton.Click, Addressof .BusinessLogic.ClearFilterButton_Click
				Addhandler .Fields.FilterPanelCollapseButton.Click, Addressof .BusinessLogic.CollapseFilterButton_Click
				Addhandler .Fields.FilterPanelExpandButton.Click, Addressof .BusinessLogic.ExpandFilterButton_Click

				'Register Filter criterion events.
				'----------------------------------

				'DBSearchTextFilterTextBox
				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, Addressof .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				' Pressing Enter in the search box runs the same handler as clicking the filter
				' button. FilterButton_Click's signature must therefore convert to this event's
				' delegate type as well as to Click's.
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ProductTypeIDFilterComboBox
				Addhandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
				' Each filter combo box pairs a value-changed handler of its own with the shared
				' FilterButton_Click for Enter.
				Addhandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ProductCategoryIDFilterComboBox
				Addhandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
				Addhandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ProductSubCategoryIDFilterComboBox
				Addhandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
				Addhandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'IsOrganicFilterCheckBox
				Addhandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged

				'IsBiodynamicFilterCheckBox
				Addhandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged

				'IsFineWineFilterCheckBox
				Addhandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged

				'IsSparklingFilterCheckBox
				Addhandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged

				'IsVegetarianFilterCheckBox
				Addhandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged

				'IsVeganFilterCheckBox
				Addhandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

				'ProducerIDFilterComboBox
				Addhandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
				' The check boxes above register only ToggleStateChanged, so Enter on a check box
				' reaches no handler from this constructor, unlike the combo boxes.
				Addhandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'SearchRegionIDFilterComboBox
				Addhandler .Fields.SearchRegionIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.SearchRegionIDFilterComboBox_SelectedValueChanged
				Addhandler .Fields.SearchRegionIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'SupplierIDFilterSelector
				AddHandler .Fields.SupplierIDFilterSelector.TextChanged, Addressof .BusinessLogic.SupplierIDFilterSelector_TextChanged
				' The selector's button is a separate control in Fields. Its Click goes to its own
				' handler, apart from the selector's TextChanged and Enter routes.
				AddHandler .Fields.SupplierIDFilterSelector_Button.Click, Addressof .BusinessLogic.SupplierIDFilterSelector_Button_Click
				AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'IsAgencyFilterCheckBox
				Addhandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged

				'IsVindiesFilterCheckBox
				Addhandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged

				'IsAgencyOrVindiesFilterCheckBox
				Addhandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged

				'IsNotAgencyAndNotVindiesFilterCheckBox
				Addhandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged

				'ProductTagIDFilterComboBox
				Addhandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
				' The same value-changed plus Enter-to-filter pattern applies to the tag, variety,
				' colour and excise code combo boxes.
				Addhandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ProductVarietyIDFilterComboBox
				Addhandler .Fields.ProductVarietyIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ProductVarietyIDFilterComboBox_SelectedValueChanged
				Addhandler .Fields.ProductVarietyIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ColourIDFilterComboBox
				AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'VintageFilterTextBox
				AddHandler .Fields.VintageFilterTextBox.TextChanged, Addressof .BusinessLogic.VintageFilterTextBox_TextChanged
				' The vintage box, unlike the combo boxes, also handles Leave. BusinessLogic
				' therefore gets a call when focus exits the box, in addition to one on each text
				' change.
				AddHandler .Fields.VintageFilterTextBox.Leave, Addressof .BusinessLogic.VintageFilterTextBox_Leave
				AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'ExciseCodeIDFilterComboBox
				Addhandler .Fields.ExciseCodeIDFilterComboBox.SelectedValueChanged, Addressof .BusinessLogic.ExciseCodeIDFilterComboBox_SelectedValueChanged
				Addhandler .Fields.ExciseCodeIDFilterComboBox.EnterKeyPressed, Addressof .BusinessLogic.FilterButton_Click

				'AddedDateFromFilterDatePicker
				AddHandler .Fields.AddedDateFromFilterDatePicker.ValueChanged, Addressof .BusinessLogic.AddedDateFromFilterDatePicker_ValueChanged
				' The date picker follows the vintage box's pattern, with separate handlers for
				' each value change and for focus leaving the picker.
				AddHandler .Fields.AddedDateFromFilterDatePicker.Leave, Addressof .BusinessLogic.AddedDateFromFilterDatePicker_Leave
				' Businesslogic differs only in letter case. Visual Basic identifiers are
				' case-insensitive, so this binds to the same BusinessLogic instance as the other
				' lines.
				AddHandler .Fields.AddedDateFromFilterDatePicker.EnterKeyPressed, Addressof .Businesslogic.FilterButton_Click

				'IsPendingFilterCheckBox
				Addhandler .Fields.IsPendingFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsPendingFilterCheckBox_ToggleStateChanged

				'IsWebAlwaysFilterCheckBox
				Addhandler .Fields.IsWebAlwaysFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsWebAlwaysFilterCheckBox_ToggleStateChanged

				'IsWebIfStockFilterCheckBox
				Addhandler .Fields.IsWebIfStockFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsWebIfStockFilterCheckBox_ToggleStateChanged

				'IsWebBondedFilterCheckBox
				Addhandler .Fields.IsWebBondedFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsWebBondedFilterCheckBox_ToggleStateChanged

				'IsWebDutyPaidFilterCheckBox
				Addhandler .Fields.IsWebDutyPaidFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsWebDutyPaidFilterCheckBox_ToggleStateChanged

				'HasStockFilterCheckBox
				Addhandler .Fields.HasStockFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.HasStockFilterCheckBox_ToggleStateChanged

				'IsActiveFilterCheckBox
				Addhandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, Addressof .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged


			End With
		End Sub

#End Region

	End Class
End Namespace
