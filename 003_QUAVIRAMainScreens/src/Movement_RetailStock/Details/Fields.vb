' Holds references to a screen's header labels, filter panel, tabs, export buttons, filter inputs
' and two grids, plus a few nullable Integer values, so other code can reach them through one
' object. It is a partial class, and all its properties are auto-implemented. Each property
' therefore starts as Nothing and stays that way until some code assigns it. No events, checks or
' syncing between properties happen here.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimeGroups
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout.Tabs

Namespace Movement_RetailStock.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Because it is ReadOnly, this can only be assigned at declaration or in a constructor, in
        ''' any part of this partial class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Components on Form
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' These filter panel controls are plain properties outside IFields, so callers need the
        ''' concrete Fields type to reach them.
        ''' </summary>
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        Property Filter_ValidationLabel As Label

        ' Variables
        Property AppScreenID As Integer?

        ' Dynamic Components
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property CategorisedTab As Tab
        Property ExportReportButton As Button
        Property ExportCategorisedReportButton As Button

        ' Filters
        Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Property DBSearchTextFilterTextBox_Label As Label

        Property ProductTypeIDFilterComboBox As ComboBox
        Property ProductTypeIDFilterComboBox_Label As Label
        Property ProductCategoryIDFilterComboBox As ComboBox
        Property ProductCategoryIDFilterComboBox_Label As Label
        Property ProductSubCategoryIDFilterComboBox As ComboBox
        Property ProductSubCategoryIDFilterComboBox_Label As Label

        ''' <summary>
        ''' The selector text box, its button and ProductID are independent properties. The text
        ''' shown and the ID held can differ, because nothing here keeps them in step.
        ''' </summary>
        Property ProductIDFilterSelector As NonMaskedTextBox
        Property ProductID As Integer?
        Property ProductIDFilterSelector_Button As Button
        Property ProductIDFilterSelector_Label As Label

        Property IsOrganicFilterCheckBox As CheckBox
        Property IsOrganicFilterCheckBox_Label As Label
        Property IsBiodynamicFilterCheckBox As CheckBox
        Property IsBiodynamicFilterCheckBox_Label As Label
        Property IsFineWineFilterCheckBox As CheckBox
        Property IsFineWineFilterCheckBox_Label As Label
        Property IsSparklingFilterCheckBox As CheckBox
        Property IsSparklingFilterCheckBox_Label As Label
        Property IsVegetarianFilterCheckBox As CheckBox
        Property IsVegetarianFilterCheckBox_Label As Label
        Property IsVeganFilterCheckBox As CheckBox
        Property IsVeganFilterCheckBox_Label As Label

        Property ProducerIDFilterComboBox As ComboBox
        Property ProducerIDFilterComboBox_Label As Label
        Property SearchRegionIDFilterComboBox As ComboBox
        Property SearchRegionIDFilterComboBox_Label As Label

        ''' <summary>
        ''' This uses the same text box, ID and button layout as the product selector. SupplierID is
        ''' likewise not tied to the text box contents.
        ''' </summary>
        Property SupplierIDFilterSelector As NonMaskedTextBox
        Property SupplierID As Integer?
        Property SupplierIDFilterSelector_Button As Button
        Property SupplierIDFilterSelector_Label As Label

        ''' <summary>
        ''' These four check boxes are separate properties, and this class enforces no relation
        ''' among their checked states.
        ''' </summary>
        Property IsAgencyFilterCheckBox As CheckBox
        Property IsAgencyFilterCheckBox_Label As Label
        Property IsVindiesFilterCheckBox As CheckBox
        Property IsVindiesFilterCheckBox_Label As Label
        Property IsAgencyOrVindiesFilterCheckBox As CheckBox
        Property IsAgencyOrVindiesFilterCheckBox_Label As Label
        Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox
        Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label

        Property ProductTagIDFilterComboBox As ComboBox
        Property ProductTagIDFilterComboBox_Label As Label
        Property ProductVarietyIDFilterComboBox As ComboBox
        Property ProductVarietyIDFilterComboBox_Label As Label

        Property ColourIDFilterComboBox As ComboBox
        Property ColourIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The type argument sets the numeric type of each box: Integer for the vintage, Decimal
        ''' for both strength bounds.
        ''' </summary>
        Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer)
        Property VintageFilterTextBox_Label As Label
        ''' <summary>
        ''' This class does not compare the minimum with the maximum, so a minimum above the maximum
        ''' can be held as is.
        ''' </summary>
        Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Property MinProductStrengthFilterTextBox_Label As Label
        Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Property MaxProductStrengthFilterTextBox_Label As Label

        Property IsActiveFilterCheckBox As CheckBox
        Property IsActiveFilterCheckBox_Label As Label
        Property HasStockFilterCheckBox As CheckBox
        Property HasStockFilterCheckBox_Label As Label

        ' Grids
        Property Grid As Grid
        Property CategorisedGrid As Grid
    End Class
End Namespace
