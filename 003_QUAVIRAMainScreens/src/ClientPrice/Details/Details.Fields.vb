' Holds references to a screen's filter controls, each paired with a caption label, plus two grids
' and a nullable product identifier. The class only declares auto-implemented properties and
' assigns none of them, so every property stays Nothing until other code sets it. Because it
' implements IFields, it can be passed wherever that interface is expected.
Imports CloudStreet


Namespace ClientPrice.Details
    Partial Public Class Fields
        Implements WinForms.Interfaces.IFields

        ''' <summary>
        ''' Nothing in this class keeps this checkbox and the one below mutually exclusive; both may
        ''' be checked at once.
        ''' </summary>
        Public Property IsAgencyOrVindiesFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsAgencyOrVindiesFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsNotAgencyAndNotVindiesFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The type, category and subcategory combo boxes are declared independently; no dependency
        ''' between their selections is set up here.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox

        Public Property ProductTypeIDFilterComboBox_Label As WinForms.Controls.Labels.Label

        Public Property ProductCategoryIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox

        Public Property ProductCategoryIDFilterComboBox_Label As WinForms.Controls.Labels.Label

        Public Property ProductSubCategoryIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox

        Public Property ProductSubCategoryIDFilterComboBox_Label As WinForms.Controls.Labels.Label

        Public Property IsOrganicFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsOrganicFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsBiodynamicFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsBiodynamicFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsFineWineFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsFineWineFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsSparklingFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsSparklingFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsVegetarianFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsVegetarianFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property IsVeganFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsVeganFilterCheckBox_Label As WinForms.Controls.Labels.Label

        Public Property ProducerIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox

        Public Property ProducerIDFilterComboBox_Label As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The product filter is a text box with a button beside it rather than a combo box.
        ''' </summary>
        Public Property ProductIDFilterSelector As WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Being Integer?, this value can be Nothing. It is stored apart from the text box, and
        ''' nothing here keeps the two in step.
        ''' </summary>
        Public Property ProductID As Integer?

        Public Property ProductIDFilterSelector_Button As WinForms.Controls.Buttons.Button

        Public Property ProductIDFilterSelector_Label As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Both strength bounds are Decimal masked numeric boxes, and nothing here checks that the
        ''' minimum does not exceed the maximum.
        ''' </summary>
        Public Property MinProductStrengthFilterTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property MinProductStrengthFilterTextBox_Label As WinForms.Controls.Labels.Label

        Public Property MaxProductStrengthFilterTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property MaxProductStrengthFilterTextBox_Label As WinForms.Controls.Labels.Label

        Public Property AccountManagerUIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox

        Public Property AccountManagerUIDFilterComboBox_Label As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Two separate grids are exposed, and no relation between them is declared in this class.
        ''' </summary>
        Public Property ClientPriceGrid As WinForms.Controls.Grids.Grid

        Public Property ClientPrice_InternalGrid As WinForms.Controls.Grids.Grid

    End Class

End Namespace
