' Holds typed references to the controls of a client price details screen, so that other code can
' reach the header, filter panel, action buttons, filter inputs and result grids through one
' object. Every member is an auto-implemented property with a public setter. Each one therefore
' starts as Nothing and is filled by assignment from elsewhere, since the class creates no control
' itself. Only the three header labels are exposed through IFields, so code that sees the object
' as IFields reaches nothing else. Most filter inputs come paired with a label property, and the
' client, supplier and product selectors each also carry a separate nullable ID.
Imports QUAVIRA.Common.Configuration
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs

Namespace ClientPrice.Details
    Partial Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' These three properties are all that this class implements of IFields, so renaming or
        ''' retyping one means changing the interface in step.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The filter panel keeps both the expanded and the collapsed variant of its label and its
        ''' toggle button, and no field here records which variant is currently showing.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' There is one validation label for the whole filter panel rather than one per input, so
        ''' any message written here replaces the previous one.
        ''' </summary>
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Because this is nullable, an unset screen ID reads as Nothing rather than zero, and
        ''' callers must check HasValue before using Value.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property ClientPriceTab As Tab
        Public Property ClientPriceSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientPriceCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AddClientPriceButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AddSalesOrder_GenerateButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ExportClientPrice_ClientReportButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ExportClientPrice_InternalReportButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Like the other filter inputs, the free-text search box is stored alongside its label as
        ''' an independent property, and the label must be assigned separately.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The selector text box holds only displayed text, while ClientID keeps the chosen key as
        ''' its own nullable value. Nothing in this class ties the two together, so code that
        ''' changes one must update the other itself.
        ''' </summary>
        Public Property ClientIDFilterSelector As NonMaskedTextBox
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientPriceGroupIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ClientPriceGroupIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This follows the same selector pattern as the client filter, with SupplierID held apart
        ''' from the text box text.
        ''' </summary>
        Public Property SupplierIDFilterSelector As NonMaskedTextBox
        Public Property SupplierID As Integer?
        Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' These four agency and vindies check boxes are plain independent properties, so nothing
        ''' here stops more than one of them from being checked at once.
        ''' </summary>
        Public Property IsAgencyFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsAgencyFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsAgencyOrVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsAgencyOrVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Product type, category and subcategory are three separate combo boxes, and any
        ''' dependency between their lists is not expressed in this class.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsOrganicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsOrganicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsBiodynamicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsFineWineFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This follows the same selector pattern again, with ProductID stored apart from the
        ''' displayed text and defaulting to Nothing.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Minimum and maximum strength form a range pair of Decimal-typed masked boxes, so their
        ''' values are read as decimals rather than as text. They are stored independently, with no
        ''' ordering between them enforced here.
        ''' </summary>
        Public Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MinProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MaxProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The account manager filter is keyed by UID rather than by ID, unlike the other combo
        ''' filters.
        ''' </summary>
        Public Property AccountManagerUIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AccountManagerUIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' These are two distinct Grid references, so code that fills or reads results must choose
        ''' which one it targets.
        ''' </summary>
        Public Property ClientPriceGrid As Grid
        Public Property ClientPrice_InternalGrid As Grid
    End Class
End Namespace
