' Event handlers for a sales order line editor that keep its price, quantity, discount, rotation
' and margin fields consistent. Every handler reads and writes the shared fields of the
' Configuration passed to the constructor. Most handlers end by calling CalcMargin, which
' recomputes MarginPercent and asks the business logic to refresh control permissions. Quantities
' are linked by the rule that item quantity equals batch quantity times batch size plus extra
' quantity, and line price is item price times item quantity. Main_PreSave requires a dispatch
' rotation number and asks for confirmation before saving a zero price or a margin below the
' floor.
Option Explicit On
Namespace SalesOrderLine_Bonded.Editor
    Public Class CustomMethods

        Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set once by the constructor; its Fields object is the state that all handlers share.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Looks up list price, item price and batch size for the selected product within the
        ''' current SalesOrderID. It then clears the rotation link and restarts the quantities,
        ''' whether or not a product is selected.
        ''' </summary>
        Friend Function ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If .ProductIDComboBox.SelectedValue IsNot Nothing Then
                    Dim result As QUAVIRA.Common.DAL.Framework.CacheItem

                    result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(.ProductIDComboBox.SelectedValue, .SalesOrderID)

                    ' A failed lookup returns an error straight away. No field is changed, and
                    ' rotation numbers and quantities are not reset.
                    If result.Success = False Then Return New QUAVIRA.Common.Structures.CustomMethodError(result)
                    ' The same early return, with nothing changed, happens when IsSingleRow is
                    ' false.
                    If result.IsSingleRow = False Then Return New QUAVIRA.Common.Structures.CustomMethodSingleRowDataError(result)

                    ' The columns are read as nullable values, so a null column leaves the
                    ' matching box empty rather than zero.
                    .ItemListPriceTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.ITEMLISTPRICE)
                    .ItemPriceTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE)
                    .BatchSizeTextBox.Value = result.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.BATCHSIZE)

                Else
                    .ItemListPriceTextBox.Value = Nothing
                    .ItemPriceTextBox.Value = Nothing
                    .BatchSizeTextBox.Value = Nothing

                End If

                .DispatchRotationNoTextBox.Value = Nothing
                .DeliveryRotationNoTextBox.Value = Nothing
                .RelatedPurchaseOrderLineID = Nothing

                ' One extra unit and no batches gives item quantity 0 × batch size + 1 = 1, which
                ' matches the item quantity set on the next line.
                .ExtraQtyTextBox.Value = 1
                .ItemQtyTextBox.Value = 1
                .BatchQtyTextBox.Value = 0

                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                ' Runs after the new item price is in place, so the margin reflects the newly
                ' selected product.
                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Setting batches clears the extra quantity, so the item quantity becomes whole batches
        ''' only. For example, 3 batches of 12 give item quantity 36.
        ''' </summary>
        Friend Function BatchQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                .ExtraQtyTextBox.Value = 0
                .ItemQtyTextBox.Value = (.BatchQtyTextBox.Value * .BatchSizeTextBox.Value) + .ExtraQtyTextBox.Value

                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Keeps the batches and adds the extras. For example, 2 batches of 10 plus 3 extra give
        ''' item quantity 23.
        ''' </summary>
        Friend Function ExtraQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                .ItemQtyTextBox.Value = (.BatchQtyTextBox.Value * .BatchSizeTextBox.Value) + .ExtraQtyTextBox.Value

                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Same recalculation as for extra quantity, so a changed batch size rescales the item
        ''' quantity. For example, 2 batches of size 15 plus 3 extra give 33.
        ''' </summary>
        Friend Function BatchSizeTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                .ItemQtyTextBox.Value = (.BatchQtyTextBox.Value * .BatchSizeTextBox.Value) + .ExtraQtyTextBox.Value

                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Reverses the batch rule by splitting item quantity into whole batches and a remainder.
        ''' For example, 25 with batch size 10 gives 2 batches and 5 extra. If batch size or item
        ''' quantity is not positive, batches are 0 and the extra equals the item quantity.
        ''' </summary>
        Friend Function ItemQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If .BatchSizeTextBox.Value > 0 AndAlso .ItemQtyTextBox.Value > 0 Then
                    ' Floor drops the fractional batch, and that part goes to the extra quantity
                    ' on the next line.
                    .BatchQtyTextBox.Value = Math.Floor(CDec(.ItemQtyTextBox.Value / .BatchSizeTextBox.Value))
                Else
                    .BatchQtyTextBox.Value = 0
                End If
                .ExtraQtyTextBox.Value = .ItemQtyTextBox.Value - (.BatchQtyTextBox.Value * .BatchSizeTextBox.Value)
                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' The discount is held as a fraction. For example, 0.1 off a list price of 50 gives an
        ''' item price of 45.
        ''' </summary>
        Friend Function DiscPercentTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                .ItemPriceTextBox.Value = .ItemListPriceTextBox.Value * (1 - .DiscPercentTextBox.Value)
                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        Friend Function ItemPriceTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If .ItemListPriceTextBox.Value > 0 Then
                    ' The multiply and divide by 100 cancel, so the result stays a fraction. For
                    ' example, price 45 on list 50 gives 0.1. The positive list price check avoids
                    ' dividing by zero.
                    .DiscPercentTextBox.Value = ((1 - (.ItemPriceTextBox.Value / .ItemListPriceTextBox.Value)) * 100) / 100
                Else
                    .DiscPercentTextBox.Value = 0
                End If
                .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

                CalcMargin(sender, e)

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Runs after the rotation number dialog. A chosen purchase order line copies its rotation
        ''' number into both dispatch and delivery and records the line's ID. With no line chosen,
        ''' all three are cleared. Margin is not recalculated here.
        ''' </summary>
        Friend Function MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(ByVal sender As Object, ByVal e As EventArgs, ByVal dialogFields As QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.Fields) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If dialogFields.PurchaseOrderLineID IsNot Nothing Then
                    .DispatchRotationNoTextBox.Value = dialogFields.RotationNo
                    .DeliveryRotationNoTextBox.Value = dialogFields.RotationNo
                    .RelatedPurchaseOrderLineID = dialogFields.PurchaseOrderLineID
                Else
                    .DispatchRotationNoTextBox.Value = Nothing
                    .DeliveryRotationNoTextBox.Value = Nothing
                    .RelatedPurchaseOrderLineID = Nothing
                End If

                Return New QUAVIRA.Common.Structures.CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' A missing dispatch rotation number stops the save with a validation message. The margin
        ''' check runs only when the price is non-zero, so a zero price gets only its own
        ''' confirmation.
        ''' </summary>
        Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If .DispatchRotationNoTextBox.Value Is Nothing Then
                    Return New QUAVIRA.Common.Structures.CustomMethodValidation("A Dispatch Rotation No must be specified")

                Else
                    If .ItemPriceTextBox.Value = 0 Then
                        If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to save this Sales order Line with a zero price?", False) <> DialogResult.Yes Then
                            Return New QUAVIRA.Common.Structures.CustomMethodCancel

                        End If
                    Else
                        If .MarginPercent < .MarginFloorPercent Then
                            ' Margin and floor are fractions shown multiplied by 100. For example,
                            ' margin 0.08 against floor 0.1 reads "8.00%" below "10.00%". Any
                            ' answer other than Yes cancels the save.
                            If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Margin for '{0}' ({1:n2}%) is below Margin Floor ({2:n2}%). Are you sure you want to go ahead with this sale?", .ProductIDComboBox.SelectedText, .MarginPercent * 100, .MarginFloorPercent * 100), True) <> DialogResult.Yes Then
                                Return New QUAVIRA.Common.Structures.CustomMethodCancel

                            End If
                        End If
                    End If

                    Return New QUAVIRA.Common.Structures.CustomMethodSuccess

                End If
            End With
        End Function

        ''' <summary>
        ''' Margin is a fraction of item price. For example, price 20 with cost 15 gives 0.25. A
        ''' price that is not positive gives 0 and avoids division by zero. ItemCostPrice is only
        ''' read here.
        ''' </summary>
        Private Sub CalcMargin(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                If .ItemPriceTextBox.Value > 0 Then
                    .MarginPercent = (.ItemPriceTextBox.Value - .ItemCostPrice) / .ItemPriceTextBox.Value
                Else
                    .MarginPercent = 0
                End If

                ' Permissions are refreshed after every margin recalculation, using the Load
                ' interaction type.
                _cfg.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Load, Nothing)
            End With
        End Sub

    End Class
End Namespace
