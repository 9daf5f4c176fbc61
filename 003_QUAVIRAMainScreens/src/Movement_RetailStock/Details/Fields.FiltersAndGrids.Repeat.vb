' Declares part of a fields class that holds references to a screen's filter controls, their
' captions, and two grids, with no logic of its own. Most filter controls are paired with a
' property of the same name plus a _Label suffix. The controls are typed by kind: check boxes,
' combo boxes, text boxes with or without numeric masks, and a selector text box with a button.
' The properties are plain auto-properties, so every reference stays Nothing until other code
' assigns it.
Namespace Movement_RetailStock.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SearchRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SearchRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The supplier filter is a plain non-masked text box. The chosen supplier is held separately
    ''' in SupplierID, and its button and label follow.
    ''' </summary>
    Public Property SupplierIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Nullable so that Nothing can stand for no supplier chosen. Nothing in this class links this
    ''' value to the selector's text, so code that sets one must keep the other in step.
    ''' </summary>
    Public Property SupplierID As System.Nullable(Of Integer)
    Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The agency and vindies check boxes, and their either or neither combinations, are four
    ''' independent properties with no shared state here. Any relation between their checked states
    ''' rests with the code that reads them.
    ''' </summary>
    Public Property IsAgencyFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsAgencyFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsAgencyOrVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsAgencyOrVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProductTagIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTagIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProductVarietyIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductVarietyIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ColourIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ColourIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The generic argument sets the numeric type the box works in. Vintage uses Integer, while the
    ''' strength boxes below use Decimal so they can hold fractional values.
    ''' </summary>
    Public Property VintageFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property VintageFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Minimum and maximum strength form a range as two separate boxes. This class does not compare
    ''' them.
    ''' </summary>
    Public Property MinProductStrengthFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MinProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property MaxProductStrengthFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MaxProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsActiveFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsActiveFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property HasStockFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasStockFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Two grids are exposed, both of the same Grid type.
    ''' </summary>
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property CategorisedGrid As CloudStreet.WinForms.Controls.Grids.Grid

End Class

End Namespace
