' Fills the bonded-stock editor's sales order line fields after the rotation number selector
' dialog closes, or clears them when the dialog returns no line. Both methods write the same four
' fields, so the filled and cleared states match, and the post-navigation handler then refreshes
' business-logic state.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Editor
Imports CloudStreet.WinForms.Base.UC
Imports CloudStreet.WinForms.Base.UC.FilterSelector

Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Structures.Enums
Imports QUAVIRA.Common.Helpers.Enums
Imports QUAVIRA.Common.Helpers.Attributes
Imports QUAVIRA.Main.Helpers
Imports QUAVIRA.Common.Helpers.Constants

Namespace BrokingBondedStock.Editor

    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

		''' <summary>
		''' Set by the constructor; both methods read and write its Fields, and the handler also
		''' calls its BusinessLogic.
		''' </summary>
		Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        'MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON_PostNav
        Friend Function MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As QUAVIRA.Main.Screens.SalesOrderLine_RotationNo.Selector.Fields) As ICustomMethodResult
            With _cfg.Fields
                If dialogFields.SalesOrderLineID IsNot Nothing Then
                    ' Looks up the bonded stock sale summary for the chosen line. A failed call,
                    ' or any row count other than one, returns an error before any field changes
                    ' or the state refresh.
                    Dim x = RENNONOR.DataLayer.BondedStockSaleSummary.Get(Nothing, dialogFields.SalesOrderLineID, False)
                    If Not x.Success Then Return New CustomMethodError(x)
                    If Not x.IsSingleRow Then Return New CustomMethodSingleRowDataError(x)

                    .RotationNoTextBox.Value = dialogFields.RotationNo
                    ' The line ID stored comes from the summary row, not from the dialog.
                    .SalesOrderLineID = x.Data.Rows(0).Field(Of Integer?)(BondedStockSaleSummary.Fields.SALESORDERLINEID)
                    .SalesOrderLineNoTextTextBox.Value = x.Data.Rows(0).Field(Of String)(BondedStockSaleSummary.Fields.SALESORDERLINENOTEXT)
                    .BatchSizeTextBox.Value = x.Data.Rows(0).Field(Of Integer?)(BondedStockSaleSummary.Fields.BATCHSIZE)
                Else
                    ' No line was chosen, so all four dependent fields are emptied instead.
                    Dim x = SalesOrderLineID_ClearDependencies(sender, e)
                    If Not x.Success Then Return x
                End If
                _cfg.BusinessLogic.RefreshState()
            End With
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Resets every field the post-navigation handler fills, and always returns success.
        ''' </summary>
        Friend Function SalesOrderLineID_ClearDependencies(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                .RotationNoTextBox.Value = Nothing
                .SalesOrderLineID = Nothing
                .SalesOrderLineNoTextTextBox.Value = Nothing
                .BatchSizeTextBox.Value = Nothing
            End With
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
