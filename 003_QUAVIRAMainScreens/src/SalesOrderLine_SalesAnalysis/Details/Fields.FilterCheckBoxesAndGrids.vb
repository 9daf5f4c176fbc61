' Keeps the label, check box and grid controls of the sales analysis details view as public
' settable properties on this part of the Fields class, which implements IFields.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Namespace SalesOrderLine_SalesAnalysis.Details
    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Public Property IsNotDeliveryFilterCheckBox_Label As Label
        ''' <summary>
        ''' Each filter check box is paired with a label property of the same name plus a _Label
        ''' suffix.
        ''' </summary>
        Public Property IsDeliveryFilterCheckBox As CheckBox
        Public Property IsDeliveryFilterCheckBox_Label As Label
        Public Property IsCreditFilterCheckBox As CheckBox
        Public Property IsCreditFilterCheckBox_Label As Label
        Public Property Grid As Grid
        Public Property SalesAnalysis_EmailAddressGrid As Grid
    End Class
End Namespace
