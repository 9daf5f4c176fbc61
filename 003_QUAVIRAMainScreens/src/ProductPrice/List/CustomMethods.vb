' Provides a pre-navigation check for the price list's export-edit button: navigation may proceed
' only when both the client-type and stock-type filter combo boxes have a value selected.
Imports QUAVIRA.Common.Models
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ProductPrice.List
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function EditExportPricesButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' If either lacks a value, the validation result carries the message back instead
                ' of success.
                If Not .ClientTypeIDFilterComboBox.SelectedValue.HasValue OrElse Not .StockTypeIDFilterComboBox.SelectedValue.HasValue Then
                    Return New CustomMethodValidation("Please select Client Type and Stock Type before exporting Product Prices")
                Else
                    Return New CustomMethodSuccess()
                End If
            End With
        End Function

    End Class
End Namespace
