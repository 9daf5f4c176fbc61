Namespace SalesOrderLine_TradingComparison.List

    ''' <summary>
    ''' Wires the screen's field events to BusinessLogic handlers. Handlers are added here and never
    ''' removed, so a second Controller on the same configuration would run every handler twice.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Fields and BusinessLogic must already exist on the configuration, because each AddressOf
        ''' binds to the BusinessLogic instance present at this point.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' With evaluates config once, but .Fields and .BusinessLogic are read again in every
            ' statement below, so each AddressOf binds to the BusinessLogic instance held at that
            ' moment. A Nothing config throws at the first AddHandler, before any handler is
            ' attached.
            With config

                ' Main Screen Fields
                AddHandler .Fields.ExportExcelReportButton.Click, AddressOf .BusinessLogic.ExportExcelReportButton_Click
                ' The two export buttons are wired to separate handlers, so each export runs only
                ' from its own button.
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                ' The filter button's handler is also the target of every EnterKeyPressed binding
                ' below.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' The clear button has its own handler, separate from FilterButton_Click, so this
                ' constructor gives clearing no link to the filter action.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two distinct buttons, each bound once to its own
                ' handler.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Each date picker has separate ValueChanged and Leave handlers plus an Enter
                ' binding. A new date filter needs all three.
                AddHandler .Fields.FromDate1FilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDate1FilterDatePicker_ValueChanged
                ' Leave is raised when focus moves out of the picker, which is separate from a
                ' value change, so one edit followed by tabbing away can run both this handler and
                ' the ValueChanged one.
                AddHandler .Fields.FromDate1FilterDatePicker.Leave, AddressOf .BusinessLogic.FromDate1FilterDatePicker_Leave
                ' Pressing Enter in a date, combo or selector filter runs the same action as the
                ' filter button. The check boxes have no Enter binding.
                AddHandler .Fields.FromDate1FilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The second picker repeats the first picker's three bindings, and each picker has
                ' its own ValueChanged and Leave methods.
                AddHandler .Fields.ToDate1FilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDate1FilterDatePicker_ValueChanged
                AddHandler .Fields.ToDate1FilterDatePicker.Leave, AddressOf .BusinessLogic.ToDate1FilterDatePicker_Leave
                AddHandler .Fields.ToDate1FilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The pickers numbered 2 are wired exactly like those numbered 1, so all four
                ' pickers share one Enter target and have no handler in common otherwise.
                AddHandler .Fields.FromDate2FilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDate2FilterDatePicker_ValueChanged
                AddHandler .Fields.FromDate2FilterDatePicker.Leave, AddressOf .BusinessLogic.FromDate2FilterDatePicker_Leave
                AddHandler .Fields.FromDate2FilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ToDate2FilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDate2FilterDatePicker_ValueChanged
                AddHandler .Fields.ToDate2FilterDatePicker.Leave, AddressOf .BusinessLogic.ToDate2FilterDatePicker_Leave
                AddHandler .Fields.ToDate2FilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Combo boxes react to SelectedValueChanged, so their handlers run on a change of
                ' selected value, not on every keystroke.
                AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Selectors react to typed text and to their lookup button through separate
                ' handlers.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                ' The lookup button is its own member of Fields, not part of the selector, so its
                ' Click needs a separate AddHandler.
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                ' Enter is bound on the selector itself, so pressing Enter while its lookup button
                ' has focus does not reach this binding.
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Every remaining combo box below gets the same two bindings: a
                ' SelectedValueChanged handler of its own and an Enter binding to the filter
                ' action.
                AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSaleLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Ten check boxes follow, each bound once to ToggleStateChanged with a handler
                ' named after the box, so adding one means a matching BusinessLogic method and one
                ' AddHandler line here.
                AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged

                AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged

                ' This box is wired on its own, and this constructor links it to neither IsAgency
                ' nor IsVindies.
                AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged

                ' Like the box above, it is bound only to its own handler, so any relation between
                ' these boxes is not set up here.
                AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged

                ' This combo comes after the check boxes but is wired like the other combos.
                ' Statement order only sets run order among handlers added to the same event, and
                ' here each event gets a single handler.
                AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The product selector repeats the client selector's pattern: TextChanged on the
                ' selector and Click on its separate lookup button.
                AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
                AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
                ' This is the last of twelve Enter bindings to FilterButton_Click: four pickers,
                ' six combos outside the check-box group plus the tag and producer combos, and two
                ' selectors.
                AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
