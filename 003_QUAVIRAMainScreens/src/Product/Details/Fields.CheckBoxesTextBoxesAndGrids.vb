' Holds references to a set of WinForms controls as auto-properties: check boxes, free-text boxes,
' integer-masked numeric boxes and grids, typed with the CloudStreet control classes. Most
' controls are paired with a Label property that has the same name plus a _Label suffix. The
' properties have no logic, so each one stays Nothing until something assigns it, and whatever
' code uses them must set them first.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids

Namespace Product.Details
  Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' This check box has no _Label companion, unlike every other check box declared here, so any
    ''' code that pairs controls with their labels by name must allow for a missing label.
    ''' </summary>
    Public Property IsOrganicCheckBox As CheckBox

    Public Property IsPendingCheckBox_Label As Label
    Public Property IsPendingCheckBox As CheckBox

    Public Property IsSparklingCheckBox_Label As Label
    Public Property IsSparklingCheckBox As CheckBox

    Public Property IsVeganCheckBox_Label As Label
    Public Property IsVeganCheckBox As CheckBox

    Public Property IsVegetarianCheckBox_Label As Label
    Public Property IsVegetarianCheckBox As CheckBox

    Public Property IsVindiesCheckBox_Label As Label
    Public Property IsVindiesCheckBox As CheckBox

    Public Property IsWebAlwaysCheckBox_Label As Label
    Public Property IsWebAlwaysCheckBox As CheckBox

    Public Property IsWebBondedCheckBox_Label As Label
    Public Property IsWebBondedCheckBox As CheckBox

    Public Property IsWebDutyPaidCheckBox_Label As Label
    Public Property IsWebDutyPaidCheckBox As CheckBox

    Public Property IsWebIfStockCheckBox_Label As Label
    Public Property IsWebIfStockCheckBox As CheckBox

    ''' <summary>
    ''' The note, bar code, URL and last-updated boxes are NonMaskedTextBox, while the age and
    ''' lead-time boxes below use MaskedNumericTextBox with Integer as the type argument.
    ''' </summary>
    Public Property LongTastingNoteTextBox_Label As Label
    Public Property LongTastingNoteTextBox As NonMaskedTextBox

    Public Property ProducerShortNotesTextBox_Label As Label
    Public Property ProducerShortNotesTextBox As NonMaskedTextBox

    Public Property ShortTastingNoteTextBox_Label As Label
    Public Property ShortTastingNoteTextBox As NonMaskedTextBox

    ''' <summary>
    ''' The age boxes are declared in name order rather than day order, so 120 comes before 30.
    ''' </summary>
    Public Property Age120DaysTextBox_Label As Label
    Public Property Age120DaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property Age30DaysTextBox_Label As Label
    Public Property Age30DaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property Age365DaysTextBox_Label As Label
    Public Property Age365DaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property Age60DaysTextBox_Label As Label
    Public Property Age60DaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property Age90DaysTextBox_Label As Label
    Public Property Age90DaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property AgeOlderDaysTextBox_Label As Label
    Public Property AgeOlderDaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property AllowSplitCaseTransferCheckBox_Label As Label
    Public Property AllowSplitCaseTransferCheckBox As CheckBox

    Public Property BarCodeCaseNoTextBox_Label As Label
    Public Property BarCodeCaseNoTextBox As NonMaskedTextBox

    Public Property BarCodeNoTextBox_Label As Label
    Public Property BarCodeNoTextBox As NonMaskedTextBox

    Public Property CanBeBottledCheckBox_Label As Label
    Public Property CanBeBottledCheckBox As CheckBox

    Public Property DeliveryLeadTimeDaysTextBox_Label As Label
    Public Property DeliveryLeadTimeDaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Property LastUpdatedTextTextBox_Label As Label
    Public Property LastUpdatedTextTextBox As NonMaskedTextBox

    Public Property ProductURLTextBox_Label As Label
    Public Property ProductURLTextBox As NonMaskedTextBox

    ''' <summary>
    ''' None of the grids has a _Label companion property.
    ''' </summary>
    Public Property ProductTagItemGrid As Grid
    Public Property ProductVarietyGrid As Grid
    Public Property Movement_LocationStockGrid As Grid
    Public Property ProductItemCostGrid As Grid

  End Class

End Namespace
