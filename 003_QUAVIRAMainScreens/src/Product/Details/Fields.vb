' Holds references to the controls and values of a product details screen, so code that builds the
' screen and code that handles its events can reach the same header labels, tab strip and tabs,
' buttons, input controls and captions through one object. Only the three header labels are bound
' to IFields members, and every other property is public on this class alone. Each input control
' is paired with a property ending in _Label for its caption, while the Integer?, Decimal? and
' Boolean? properties carry record IDs, a stock total and flags. The class has no logic of its
' own: each property is an auto-property that starts as Nothing and is read and written by
' whatever code holds the instance.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Menus
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs

Namespace Product.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Being ReadOnly, _cfg can be assigned only where it is declared or in a constructor, and
        ''' it holds Nothing until one of those sets it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Header"

        ''' <summary>
        ''' These three labels implement IFields members, so code that works through the interface
        ''' rather than this class reaches the header labels but not the tabs, buttons or inputs.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable, so Nothing can mark a screen with no ID assigned, which stays distinct from an
        ''' ID of 0.
        ''' </summary>
        Public Property AppScreenID As Integer?

#End Region

#Region "Tabs"

        ''' <summary>
        ''' The tab strip and its five tabs are reference-type auto-properties that start as
        ''' Nothing, so each must be assigned before any code uses it, since nothing here creates
        ''' them.
        ''' </summary>
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
        Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ProductNotesTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property AdditionalDetailsTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property Movement_LocationStockTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ProductItemCostTab As CloudStreet.WinForms.Layout.Tabs.Tab

#End Region

#Region "Buttons"

        '  Main Tab
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The Main, Product Notes and Additional Details tabs each have their own Save and Cancel
        ''' pair of properties rather than one shared pair.
        ''' </summary>
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' Product Notes Tab
        Public Property ProductNotesSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductNotesCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' Additional Details Tab
        Public Property AdditionalDetailsSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AdditionalDetailsCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' Main Buttons
        Public Property DeleteButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' These buttons are grouped under the Main Buttons heading rather than under any one tab.
        ''' </summary>
        Public Property AddProductButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AddCopyProductButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property CalcAvgCostButton As CloudStreet.WinForms.Controls.Buttons.Button


        ' Main Tab 
        Public Property Main_ViewProductPriceRetailButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Retail, trade and bonded prices each have a view button and an edit button, named to
        ''' parallel the RetailProductPriceID, TradeProductPriceID and BondedProductPriceID values
        ''' and the RetailPriceTextBox, TradePriceTextBox and BondedPriceTextBox inputs.
        ''' </summary>
        Public Property Main_ViewProductPriceTradeButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewProductPriceBondedButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewSupplierPriceButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_RetailButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_TradeButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_BondedButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditSupplierPriceButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewClientPriceButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' Product Notes Tab
        Public Property ProductNotes_EditProducerButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' Additional Details Tab
        Public Property AdditionalDetails_OpenButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#Region "Properties"

        ''' <summary>
        ''' Integer? lets Nothing stand for no bonded price ID, so a reader must test HasValue or Is
        ''' Nothing before using .Value, which throws InvalidOperationException when the value is
        ''' Nothing.
        ''' </summary>
        Public Property BondedProductPriceID As Integer?


        ''' <summary>
        ''' Used to show the Supplier Price Dropdown
        ''' </summary>
        ''' <remarks></remarks>
        Public Property HasMultipleSupplierPrice As Boolean?


        ''' <summary>
        ''' ProductFullName is a plain String with no input control of its own, unlike the name held
        ''' in ProductNameTextBox.
        ''' </summary>
        Public Property ProductFullName As String

        ''' <summary>
        ''' ProductID and NewProductID are separate nullable values, so both can be set at once and
        ''' can hold different IDs.
        ''' </summary>
        Public Property ProductID As Integer?


        Public Property RetailProductPriceID As Integer?


        ''' <summary>
        ''' Used to show the Supplier Price Dropdown
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SupplierPriceID As Integer?


        ''' <summary>
        ''' Decimal? keeps an unknown stock total apart from a real one: Nothing means no total was
        ''' set, while 0D is a total of zero, and VB's lifted arithmetic turns a sum such as 3.5D +
        ''' Nothing into Nothing.
        ''' </summary>
        Public Property TotalStockQty As Decimal?


        Public Property TradeProductPriceID As Integer?


        Public Property NewProductID As Integer?

        ''' <summary>
        ''' Each of these Boolean? flags has three states, and an If test treats Nothing as False,
        ''' so an unset flag behaves like False unless the code checks HasValue first.
        ''' </summary>
        Public Property IsProductCategoryReq As Boolean?

        Public Property IsStrengthReq As Boolean?
        Public Property IsVolumeReq As Boolean?


#End Region


        ''' <summary>
        ''' Every input control from here on is paired with a caption property of the same name plus
        ''' _Label, so code that shows, hides or marks a field can reach both the control and its
        ''' caption by name.
        ''' </summary>
        Public Property BondedPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BondedPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ClientPriceCountTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The Of Integer type parameter limits this box to whole numbers, which suits a count,
        ''' whereas the Of Decimal price boxes keep a fractional part such as 12.50.
        ''' </summary>
        Public Property ClientPriceCountTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ColourIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ColourIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DutyItemPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DutyItemPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ExciseCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' NonMaskedTextBox is used for code, name and text fields, and
        ''' SupplierItemPriceTextTextBox is also non-masked, so its contents are free text rather
        ''' than a typed Decimal like the other price boxes.
        ''' </summary>
        Public Property ExciseCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsActiveCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ItemCostPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ItemCostPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ItemDeliveryCostTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ItemDeliveryCostTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ProducerIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProducerIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductStrengthTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Strength, volume and weight are Decimal boxes, so a value such as 13.5 keeps its
        ''' fractional part instead of being cut to 13.
        ''' </summary>
        Public Property ProductStrengthTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ProductTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductVolumeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductVolumeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ProductWeightTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductWeightTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property RegionIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RegionIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property RetailPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RetailPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property RRPTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RRPTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SupplierItemPriceTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SupplierItemPriceTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TradePriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TradePriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property VATTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property VATTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property VintageTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Of Integer, so the vintage box holds whole numbers only and has no fractional part.
        ''' </summary>
        Public Property VintageTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ProductCategoryIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Category and subcategory are separate combo boxes, and IsProductCategoryReq is a
        ''' Boolean? held apart from them, so nothing in this class ties the flag to either combo
        ''' box.
        ''' </summary>
        Public Property ProductCategoryIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductSubCategoryIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property IsAgencyCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' These flags use the library CheckBox, as IsActiveCheckBox does, so their state is held
        ''' in the control rather than in a Boolean? property like IsStrengthReq or IsVolumeReq.
        ''' </summary>
        Public Property IsAgencyCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsBiodynamicCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsBiodynamicCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsFineWineCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsFineWineCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsOrganicCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label


    End Class

End Namespace
