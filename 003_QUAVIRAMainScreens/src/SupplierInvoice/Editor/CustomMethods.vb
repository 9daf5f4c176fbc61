' Handles the Validated events of the supplier invoice total fields. When the ex-VAT total is
' validated, a VAT rate is looked up, VAT is computed from it, and the inc-VAT total is set to the
' sum of the two. When the VAT total is validated, only the sum is recomputed. Both handlers mark
' the data binder dirty and refresh control permissions. They report their outcome as result
' objects; a failed rate lookup returns an error before any field is changed.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.DAL.Silos.Accountancy
Imports QUAVIRA.Common.DAL.Silos.SalesAndPurchaseOrders
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace SupplierInvoice.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

#Region " Private property declarations. "

        ''' <summary>
        ''' Configuration giving access to the fields, the data binder and the business logic.
        ''' </summary>
        Private _cfg As Configuration

#End Region

#Region " Public methods. "

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Internal methods. "

        Friend Function TotalExcVATTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If .TotalExcVATTextBox IsNot Nothing AndAlso .TotalExcVATTextBox.Value IsNot Nothing Then
                    ' Fetches a VAT rate record from the data layer using fixed arguments.
                    Dim vatRateItem As CacheItem = DataLayer.VATRate.Get(True, 1, False)
                    If Not vatRateItem.Success Then Return New CustomMethodError(vatRateItem, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SupplierInvoice.Editor\CustomMethods.vb", "TotalExcVATTextBox_Validated")
                    ' Any result other than a single row is returned as an error, because the rate
                    ' is read from row 0.
                    If Not vatRateItem.IsSingleRow Then Return New CustomMethodSingleRowDataError(vatRateItem, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SupplierInvoice.Editor\CustomMethods.vb", "TotalExcVATTextBox_Validated")
                    ' For example, an ex-VAT total of 100 and a rate of 0.20 give a VAT of 20. A
                    ' null rate gives a null VAT, so the sum below is skipped.
                    .TotalVATTextBox.Value = .TotalExcVATTextBox.Value * vatRateItem.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.VATRate.Fields.VATRATE)
                End If

                ' The inc-VAT total is set only when both values are present; continuing the
                ' example, 100 + 20 = 120.
                If .TotalExcVATTextBox IsNot Nothing AndAlso .TotalVATTextBox IsNot Nothing AndAlso .TotalExcVATTextBox.Value IsNot Nothing AndAlso .TotalVATTextBox.Value IsNot Nothing Then .TotalIncVATTextBox.Value = .TotalExcVATTextBox.Value + .TotalVATTextBox.Value
            End With
            ' The form is marked dirty even when no total was recalculated.
            _cfg.DataBinder.IsDirty = True
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.UserAction, Nothing)
            Return New CustomMethodSuccess()
        End Function

        Friend Function TotalVATTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' A VAT value the user typed in is kept, not recalculated from the rate; only the
                ' inc-VAT total is refreshed from it.
                If .TotalExcVATTextBox IsNot Nothing AndAlso .TotalVATTextBox IsNot Nothing AndAlso .TotalExcVATTextBox.Value IsNot Nothing AndAlso .TotalVATTextBox.Value IsNot Nothing Then .TotalIncVATTextBox.Value = .TotalExcVATTextBox.Value + .TotalVATTextBox.Value
            End With
            _cfg.DataBinder.IsDirty = True
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.UserAction, Nothing)
            Return New CustomMethodSuccess()
        End Function

#End Region

    End Class
End Namespace
