' Declares the control references for a product list screen as auto-implemented properties of a
' partial Fields class that implements IFields. The class holds no logic of its own. Each filter
' input property X has a matching X_Label property for its caption, and the filter pairs sit in
' the Filters region. A search-text label and two grids sit outside that region. None of the
' properties has an initializer, so each stays Nothing until a control is assigned, and callers
' must allow for that.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers

Namespace ProductList.Details

    Partial Public Class Fields

        Implements IFields

        ''' <summary>
        ''' Unlike the filter members below, this caption label has no input property beside it in
        ''' this part of the class.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As Label

#Region  "Filters"

        Public Property IsUserProductFilterCheckBox As CheckBox
        Public Property IsUserProductFilterCheckBox_Label As Label

        ''' <summary>
        ''' The type, category and subcategory combo boxes are independent references, and nothing
        ''' in this class links their selections to one another.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label

        Public Property ProductCategoryIDFilterComboBox As ComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As Label

        Public Property ProductSubCategoryIDFilterComboBox As ComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As Label

        Public Property IsOrganicFilterCheckBox As CheckBox
        Public Property IsOrganicFilterCheckBox_Label As Label

        Public Property IsBiodynamicFilterCheckBox As CheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As Label


        Public Property IsFineWineFilterCheckBox As CheckBox
        Public Property IsFineWineFilterCheckBox_Label As Label

        Public Property IsSparklingFilterCheckBox As CheckBox
        Public Property IsSparklingFilterCheckBox_Label As Label

        Public Property IsVegetarianFilterCheckBox As CheckBox
        Public Property IsVegetarianFilterCheckBox_Label As Label

        Public Property IsVeganFilterCheckBox As CheckBox
        Public Property IsVeganFilterCheckBox_Label As Label

        Public Property ProducerIDFilterComboBox As ComboBox
        Public Property ProducerIDFilterComboBox_Label As Label

        Public Property SearchRegionIDFilterComboBox As ComboBox
        Public Property SearchRegionIDFilterComboBox_Label As Label

        ''' <summary>
        ''' The supplier filter is split into a text box, a button and a label, plus the nullable
        ''' SupplierID below, so an ID value can be held apart from the displayed text.
        ''' </summary>
        Public Property SupplierIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Nothing means no supplier ID is held, and reading .Value while it is Nothing throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Property SupplierID As Integer?
        Public Property SupplierIDFilterSelector_Button As Button
        Public Property SupplierIDFilterSelector_Label As Label

        Public Property IsAgencyFilterCheckBox As CheckBox
        Public Property IsAgencyFilterCheckBox_Label As Label

        Public Property IsVindiesFilterCheckBox As CheckBox
        Public Property IsVindiesFilterCheckBox_Label As Label

        ''' <summary>
        ''' These two combined options are plain CheckBox references with no rule here keeping them
        ''' consistent with IsAgency and IsVindies.
        ''' </summary>
        Public Property IsAgencyOrVindiesFilterCheckBox As CheckBox
        Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label

        Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label


        Public Property ProductTagIDFilterComboBox As ComboBox
        Public Property ProductTagIDFilterComboBox_Label As Label

        Public Property ProductVarietyIDFilterComboBox As ComboBox
        Public Property ProductVarietyIDFilterComboBox_Label As Label


        Public Property ColourIDFilterComboBox As ComboBox
        Public Property ColourIDFilterComboBox_Label As Label


        ''' <summary>
        ''' The Integer type argument gives the vintage box whole numbers, while the strength bounds
        ''' below use Decimal.
        ''' </summary>
        Public Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property VintageFilterTextBox_Label As Label

        ''' <summary>
        ''' Min and max strength are separate boxes, and no ordering between the two values is
        ''' enforced in this class.
        ''' </summary>
        Public Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MinProductStrengthFilterTextBox_Label As Label

        Public Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MaxProductStrengthFilterTextBox_Label As Label

        Public Property ExciseCodeIDFilterComboBox As ComboBox
        Public Property ExciseCodeIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Only a From date is declared for the added-date filter.
        ''' </summary>
        Public Property AddedDateFromFilterDatePicker As DatePicker
        Public Property AddedDateFromFilterDatePicker_Label As Label

        Public Property IsPendingFilterCheckBox As CheckBox
        Public Property IsPendingFilterCheckBox_Label As Label

        Public Property IsWebAlwaysFilterCheckBox As CheckBox
        Public Property IsWebAlwaysFilterCheckBox_Label As Label

        Public Property IsWebIfStockFilterCheckBox As CheckBox
        Public Property IsWebIfStockFilterCheckBox_Label As Label

        Public Property IsWebBondedFilterCheckBox As CheckBox
        Public Property IsWebBondedFilterCheckBox_Label As Label

        Public Property IsWebDutyPaidFilterCheckBox As CheckBox
        Public Property IsWebDutyPaidFilterCheckBox_Label As Label

        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label

#End Region

        ''' <summary>
        ''' These grids are declared after the Filters region, so they are not part of the filter
        ''' set.
        ''' </summary>
        Public Property Grid As Grid
        Public Property Product_LabelGrid As Grid

    End Class

End Namespace
