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
        ''' Every member of this class implements a member of IFields. Renaming, retyping or
        ''' removing one here must be matched in the interface, or the class stops compiling. The
        ''' properties hold references to controls and do not create them.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As Label Implements IFields.DBSearchTextFilterTextBox_Label

#Region  "Filters"

        ''' <summary>
        ''' Each filter control is paired with a property of the same name plus _Label for its
        ''' caption. Keep the pair together when adding, moving or renaming a filter so the two stay
        ''' in step.
        ''' </summary>
        Public Property IsUserProductFilterCheckBox As CheckBox Implements IFields.IsUserProductFilterCheckBox
        Public Property IsUserProductFilterCheckBox_Label As Label Implements IFields.IsUserProductFilterCheckBox_Label

        Public Property ProductTypeIDFilterComboBox As ComboBox Implements IFields.ProductTypeIDFilterComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label Implements IFields.ProductTypeIDFilterComboBox_Label

        Public Property ProductCategoryIDFilterComboBox As ComboBox Implements IFields.ProductCategoryIDFilterComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As Label Implements IFields.ProductCategoryIDFilterComboBox_Label

        Public Property ProductSubCategoryIDFilterComboBox As ComboBox Implements IFields.ProductSubCategoryIDFilterComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As Label Implements IFields.ProductSubCategoryIDFilterComboBox_Label

        Public Property IsOrganicFilterCheckBox As CheckBox Implements IFields.IsOrganicFilterCheckBox
        Public Property IsOrganicFilterCheckBox_Label As Label Implements IFields.IsOrganicFilterCheckBox_Label

        Public Property IsBiodynamicFilterCheckBox As CheckBox Implements IFields.IsBiodynamicFilterCheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As Label Implements IFields.IsBiodynamicFilterCheckBox_Label


        Public Property IsFineWineFilterCheckBox As CheckBox Implements IFields.IsFineWineFilterCheckBox
        Public Property IsFineWineFilterCheckBox_Label As Label Implements IFields.IsFineWineFilterCheckBox_Label

        Public Property IsSparklingFilterCheckBox As CheckBox Implements IFields.IsSparklingFilterCheckBox
        Public Property IsSparklingFilterCheckBox_Label As Label Implements IFields.IsSparklingFilterCheckBox_Label

        Public Property IsVegetarianFilterCheckBox As CheckBox Implements IFields.IsVegetarianFilterCheckBox
        Public Property IsVegetarianFilterCheckBox_Label As Label Implements IFields.IsVegetarianFilterCheckBox_Label

        Public Property IsVeganFilterCheckBox As CheckBox Implements IFields.IsVeganFilterCheckBox
        Public Property IsVeganFilterCheckBox_Label As Label Implements IFields.IsVeganFilterCheckBox_Label

        Public Property ProducerIDFilterComboBox As ComboBox Implements IFields.ProducerIDFilterComboBox
        Public Property ProducerIDFilterComboBox_Label As Label Implements IFields.ProducerIDFilterComboBox_Label

        Public Property SearchRegionIDFilterComboBox As ComboBox Implements IFields.SearchRegionIDFilterComboBox
        Public Property SearchRegionIDFilterComboBox_Label As Label Implements IFields.SearchRegionIDFilterComboBox_Label

        ''' <summary>
        ''' The supplier filter is a plain text box with a button beside it, not a combo box. The
        ''' chosen supplier's key therefore lives in SupplierID rather than in a selected value. As
        ''' an Integer? it starts as Nothing until something assigns it.
        ''' </summary>
        Public Property SupplierIDFilterSelector As NonMaskedTextBox Implements IFields.SupplierIDFilterSelector
        Public Property SupplierID As Integer? Implements IFields.SupplierID
        Public Property SupplierIDFilterSelector_Button As Button Implements IFields.SupplierIDFilterSelector_Button
        Public Property SupplierIDFilterSelector_Label As Label Implements IFields.SupplierIDFilterSelector_Label

        ''' <summary>
        ''' The agency and Vindies check boxes, and their Or and NotAndNot combinations, are four
        ''' independent properties. Nothing in this class keeps their states consistent with each
        ''' other.
        ''' </summary>
        Public Property IsAgencyFilterCheckBox As CheckBox Implements IFields.IsAgencyFilterCheckBox
        Public Property IsAgencyFilterCheckBox_Label As Label Implements IFields.IsAgencyFilterCheckBox_Label

        Public Property IsVindiesFilterCheckBox As CheckBox Implements IFields.IsVindiesFilterCheckBox
        Public Property IsVindiesFilterCheckBox_Label As Label Implements IFields.IsVindiesFilterCheckBox_Label

        Public Property IsAgencyOrVindiesFilterCheckBox As CheckBox Implements IFields.IsAgencyOrVindiesFilterCheckBox
        Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label Implements IFields.IsAgencyOrVindiesFilterCheckBox_Label

        Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox Implements IFields.IsNotAgencyAndNotVindiesFilterCheckBox
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label Implements IFields.IsNotAgencyAndNotVindiesFilterCheckBox_Label


        Public Property ProductTagIDFilterComboBox As ComboBox Implements IFields.ProductTagIDFilterComboBox
        Public Property ProductTagIDFilterComboBox_Label As Label Implements IFields.ProductTagIDFilterComboBox_Label

        Public Property ProductVarietyIDFilterComboBox As ComboBox Implements IFields.ProductVarietyIDFilterComboBox
        Public Property ProductVarietyIDFilterComboBox_Label As Label Implements IFields.ProductVarietyIDFilterComboBox_Label


        Public Property ColourIDFilterComboBox As ComboBox Implements IFields.ColourIDFilterComboBox
        Public Property ColourIDFilterComboBox_Label As Label Implements IFields.ColourIDFilterComboBox_Label


        Public Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer) Implements IFields.VintageFilterTextBox
        Public Property VintageFilterTextBox_Label As Label Implements IFields.VintageFilterTextBox_Label

        ''' <summary>
        ''' Strength bounds use Decimal so fractional values such as 12.5 can be entered. Vintage
        ''' uses Integer, which takes whole years only.
        ''' </summary>
        Public Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal) Implements IFields.MinProductStrengthFilterTextBox
        Public Property MinProductStrengthFilterTextBox_Label As Label Implements IFields.MinProductStrengthFilterTextBox_Label

        ''' <summary>
        ''' The minimum and maximum are independent properties, and nothing in this class keeps the
        ''' minimum at or below the maximum.
        ''' </summary>
        Public Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal) Implements IFields.MaxProductStrengthFilterTextBox
        Public Property MaxProductStrengthFilterTextBox_Label As Label Implements IFields.MaxProductStrengthFilterTextBox_Label

        Public Property ExciseCodeIDFilterComboBox As ComboBox Implements IFields.ExciseCodeIDFilterComboBox
        Public Property ExciseCodeIDFilterComboBox_Label As Label Implements IFields.ExciseCodeIDFilterComboBox_Label

        Public Property AddedDateFromFilterDatePicker As DatePicker Implements IFields.AddedDateFromFilterDatePicker
        Public Property AddedDateFromFilterDatePicker_Label As Label Implements IFields.AddedDateFromFilterDatePicker_Label

        Public Property IsPendingFilterCheckBox As CheckBox Implements IFields.IsPendingFilterCheckBox
        Public Property IsPendingFilterCheckBox_Label As Label Implements IFields.IsPendingFilterCheckBox_Label

        Public Property IsWebAlwaysFilterCheckBox As CheckBox Implements IFields.IsWebAlwaysFilterCheckBox
        Public Property IsWebAlwaysFilterCheckBox_Label As Label Implements IFields.IsWebAlwaysFilterCheckBox_Label

        Public Property IsWebIfStockFilterCheckBox As CheckBox Implements IFields.IsWebIfStockFilterCheckBox
        Public Property IsWebIfStockFilterCheckBox_Label As Label Implements IFields.IsWebIfStockFilterCheckBox_Label

        Public Property IsWebBondedFilterCheckBox As CheckBox Implements IFields.IsWebBondedFilterCheckBox
        Public Property IsWebBondedFilterCheckBox_Label As Label Implements IFields.IsWebBondedFilterCheckBox_Label

        Public Property IsWebDutyPaidFilterCheckBox As CheckBox Implements IFields.IsWebDutyPaidFilterCheckBox
        Public Property IsWebDutyPaidFilterCheckBox_Label As Label Implements IFields.IsWebDutyPaidFilterCheckBox_Label

        Public Property IsActiveFilterCheckBox As CheckBox Implements IFields.IsActiveFilterCheckBox
        Public Property IsActiveFilterCheckBox_Label As Label Implements IFields.IsActiveFilterCheckBox_Label

#End Region

        ''' <summary>
        ''' There are two grids, Grid and Product_LabelGrid, each declared through its own IFields
        ''' member.
        ''' </summary>
        Public Property Grid As Grid Implements IFields.Grid
        Public Property Product_LabelGrid As Grid Implements IFields.Product_LabelGrid

    End Class

End Namespace
