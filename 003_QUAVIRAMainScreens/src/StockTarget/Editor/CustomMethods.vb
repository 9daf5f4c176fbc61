' Provides the screen's custom pre-save hook, which BusinessLogic calls after the binder pre-save.
' It clears IsMoveStock, then asks whether to move stock only when a default stock location is
' chosen and differs from PrevDefaultStockLocationID.
Imports CloudStreet
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Queries
Imports QUAVIRA.Common.Queries.Filters
Imports QUAVIRA.Common.Queries.Views
Imports QUAVIRA.Common.Structures

Namespace StockTarget.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Friend Function Main_PreSave(ByVal sender As System.Object, ByVal e As System.EventArgs) As ICustomMethodResult

            With _cfg.Fields
                .IsMoveStock = False
                ' For example, an unchanged or empty default location raises no prompt and leaves
                ' the flag False.
                If .DefaultStockLocationIDComboBox.SelectedValue.HasValue AndAlso Not .PrevDefaultStockLocationID.Equals(.DefaultStockLocationIDComboBox.SelectedValue) Then
                    .IsMoveStock =
                        (WinForms.Helpers.MessageBoxHelper.ShowYesNo(
                            "Do you want to update the Default Stock Location for this Product and move all existing stock to this Location?") = _
                            Windows.Forms.DialogResult.Yes)
                End If
            End With

            ' Always returns success, so this hook never stops the save.
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
