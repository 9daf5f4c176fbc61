' Connects the product details screen's controls to its logic. Given one configuration, the
' constructor subscribes a handler on the configuration's BusinessLogic object to the events
' exposed by its Fields object: button clicks, the tab change, grid events, combo selections, text
' changes and check toggles. The controller keeps no state of its own. After construction, each
' wired event goes straight from the control to the matching BusinessLogic method.
Namespace Product.Details

    Public Class Controller

        ''' <summary>
        ''' Both config.Fields and config.BusinessLogic must already exist when this runs, because
        ''' each AddHandler reads the control and the handler target at that moment. Events a
        ''' control raises before this point reach none of these handlers. Calling this twice with
        ''' the same configuration subscribes every handler twice, so each of those events would
        ''' then run its handler two times.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The main, product notes and additional details save buttons each have their own
                ' handler, while their three cancel buttons share CancelButton_Click. A change to
                ' cancel behaviour therefore affects all three pages together.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ProductNotesSaveButton.Click, AddressOf .BusinessLogic.ProductNotesSaveButton_Click
                AddHandler .Fields.ProductNotesCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.AdditionalDetailsSaveButton.Click, AddressOf .BusinessLogic.AdditionalDetailsSaveButton_Click
                AddHandler .Fields.AdditionalDetailsCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' Visual Basic resolves names without regard to case, so the upper-case spelling
                ' of these handler names only has to match the BusinessLogic members by letters,
                ' not by case.
                AddHandler .Fields.AddProductButton.Click, AddressOf .BusinessLogic.ADDPRODUCTBUTTON_Click
                AddHandler .Fields.AddCopyProductButton.Click, AddressOf .BusinessLogic.ADDCOPYPRODUCTBUTTON_Click
                AddHandler .Fields.CalcAvgCostButton.Click, AddressOf .BusinessLogic.CalcAvgCostButton_Click
                ' Retail, trade, bonded and supplier prices each get a separate view handler here
                ' and a separate edit handler below, and none is shared. Adding another price kind
                ' therefore needs its buttons plus two new lines.
                AddHandler .Fields.Main_ViewProductPriceRetailButton.Click, AddressOf .BusinessLogic.MAIN_VIEWPRODUCTPRICERETAILBUTTON_Click
                AddHandler .Fields.Main_ViewProductPriceTradeButton.Click, AddressOf .BusinessLogic.MAIN_VIEWPRODUCTPRICETRADEBUTTON_Click
                AddHandler .Fields.Main_ViewProductPriceBondedButton.Click, AddressOf .BusinessLogic.MAIN_VIEWPRODUCTPRICEBONDEDBUTTON_Click
                AddHandler .Fields.Main_ViewSupplierPriceButton.Click, AddressOf .BusinessLogic.MAIN_VIEWSUPPLIERPRICEBUTTON_Click
                AddHandler .Fields.Main_EditProductPrice_RetailButton.Click, AddressOf .BusinessLogic.MAIN_EDITPRODUCTPRICE_RETAILBUTTON_Click
                AddHandler .Fields.Main_EditProductPrice_TradeButton.Click, AddressOf .BusinessLogic.MAIN_EDITPRODUCTPRICE_TRADEBUTTON_Click
                AddHandler .Fields.Main_EditProductPrice_BondedButton.Click, AddressOf .BusinessLogic.MAIN_EDITPRODUCTPRICE_BONDEDBUTTON_Click
                AddHandler .Fields.Main_EditSupplierPriceButton.Click, AddressOf .BusinessLogic.MAIN_EDITSUPPLIERPRICEBUTTON_Click
                AddHandler .Fields.Main_ViewClientPriceButton.Click, AddressOf .BusinessLogic.MAIN_VIEWCLIENTPRICEBUTTON_Click
                AddHandler .Fields.ProductNotes_EditProducerButton.Click, AddressOf .BusinessLogic.PRODUCTNOTES_EDITPRODUCERBUTTON_Click
                AddHandler .Fields.AdditionalDetails_OpenButton.Click, AddressOf .BusinessLogic.AdditionalDetails_OpenButton_Click

                'Tag Item Grid
                AddHandler .Fields.ProductTagItemGrid.ButtonClick, AddressOf .BusinessLogic.ProductTagItemGrid_ButtonClick
                ' Both editable grids are wired with the same five events in the same order.
                ' GridChanged reports edits as they happen, and Leave reports when focus moves off
                ' the grid.
                AddHandler .Fields.ProductTagItemGrid.GridChanged, AddressOf .BusinessLogic.ProductTagItemGrid_GridChanged
                AddHandler .Fields.ProductTagItemGrid.Leave, AddressOf .BusinessLogic.ProductTagItemGrid_Leave
                AddHandler .Fields.ProductTagItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProductTagItemGrid_CellEditorInitialised
                AddHandler .Fields.ProductTagItemGrid.RowClick, AddressOf .BusinessLogic.ProductTagItemGrid_RowClick

                'Variety Item Grid
                AddHandler .Fields.ProductVarietyGrid.ButtonClick, AddressOf .BusinessLogic.ProductVarietyGrid_ButtonClick
                AddHandler .Fields.ProductVarietyGrid.GridChanged, AddressOf .BusinessLogic.ProductVarietyGrid_GridChanged
                AddHandler .Fields.ProductVarietyGrid.Leave, AddressOf .BusinessLogic.ProductVarietyGrid_Leave
                AddHandler .Fields.ProductVarietyGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProductVarietyGrid_CellEditorInitialised
                AddHandler .Fields.ProductVarietyGrid.RowClick, AddressOf .BusinessLogic.ProductVarietyGrid_RowClick

                'Product Item Grid
                AddHandler .Fields.Movement_LocationStockGrid.ButtonClick, AddressOf .BusinessLogic.Movement_LocationStockGrid_ButtonClick
                ' These two grids get only ButtonClick and RowDoubleClick, without the
                ' GridChanged, Leave or editor events used for the grids above. Changes inside
                ' them are therefore not reported to the logic through this wiring.
                AddHandler .Fields.Movement_LocationStockGrid.RowDoubleClick, AddressOf .BusinessLogic.Movement_LocationStockGrid_RowDoubleClick
                AddHandler .Fields.ProductItemCostGrid.ButtonClick, AddressOf .BusinessLogic.ProductItemCostGrid_ButtonClick
                AddHandler .Fields.ProductItemCostGrid.RowDoubleClick, AddressOf .BusinessLogic.ProductItemCostGrid_RowDoubleClick

                ' Each data-entry control has its own handler rather than one shared change
                ' handler. A new field on the screen needs both its control in Fields and a
                ' matching line here.
                AddHandler .Fields.ColourIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.ProducerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDComboBox_SelectedValueChanged
                ' TextChanged is raised for each change to the text, so these handlers run once
                ' per keystroke rather than once per completed entry.
                AddHandler .Fields.ProductCodeTextBox.TextChanged, AddressOf .BusinessLogic.ProductCodeTextBox_TextChanged
                AddHandler .Fields.ProductNameTextBox.TextChanged, AddressOf .BusinessLogic.ProductNameTextBox_TextChanged
                AddHandler .Fields.ProductStrengthTextBox.TextChanged, AddressOf .BusinessLogic.ProductStrengthTextBox_TextChanged
                AddHandler .Fields.ProductTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProductVolumeTextBox.TextChanged, AddressOf .BusinessLogic.ProductVolumeTextBox_TextChanged
                AddHandler .Fields.ProductWeightTextBox.TextChanged, AddressOf .BusinessLogic.ProductWeightTextBox_TextChanged
                AddHandler .Fields.RegionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionIDComboBox_SelectedValueChanged
                AddHandler .Fields.VATTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VATTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.VintageTextBox.TextChanged, AddressOf .BusinessLogic.VintageTextBox_TextChanged
                AddHandler .Fields.ProductCategoryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProductSubCategoryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDComboBox_SelectedValueChanged

                ' The product flag check boxes report through ToggleStateChanged with one handler
                ' per flag, so a flag's handler runs whenever that box changes state.
                AddHandler .Fields.IsAgencyCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyCheckBox_ToggleStateChanged
                AddHandler .Fields.IsBiodynamicCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicCheckBox_ToggleStateChanged
                AddHandler .Fields.IsFineWineCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineCheckBox_ToggleStateChanged
                AddHandler .Fields.IsOrganicCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPendingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPendingCheckBox_ToggleStateChanged
                AddHandler .Fields.IsSparklingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVeganCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVegetarianCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVindiesCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebAlwaysCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebAlwaysCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebIfStockCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebIfStockCheckBox_ToggleStateChanged

                ' Tasting notes, barcodes, lead time, URL and the split-case and bottling flags
                ' follow the same one-control, one-handler pattern as the fields above.
                AddHandler .Fields.LongTastingNoteTextBox.TextChanged, AddressOf .BusinessLogic.LongTastingNoteTextBox_TextChanged
                AddHandler .Fields.ShortTastingNoteTextBox.TextChanged, AddressOf .BusinessLogic.ShortTastingNoteTextBox_TextChanged
                AddHandler .Fields.AllowSplitCaseTransferCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.AllowSplitCaseTransferCheckBox_ToggleStateChanged
                AddHandler .Fields.BarCodeCaseNoTextBox.TextChanged, AddressOf .BusinessLogic.BarCodeCaseNoTextBox_TextChanged
                AddHandler .Fields.BarCodeNoTextBox.TextChanged, AddressOf .BusinessLogic.BarCodeNoTextBox_TextChanged
                AddHandler .Fields.CanBeBottledCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.CanBeBottledCheckBox_ToggleStateChanged
                AddHandler .Fields.DeliveryLeadTimeDaysTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryLeadTimeDaysTextBox_TextChanged
                AddHandler .Fields.ProductURLTextBox.TextChanged, AddressOf .BusinessLogic.ProductURLTextBox_TextChanged

            End With

        End Sub

    End Class

End Namespace
