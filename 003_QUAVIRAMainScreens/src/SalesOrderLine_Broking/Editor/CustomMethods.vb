' Editor screen logic for a broking sales order line. It sets the price captions by the VAT flag,
' fills pricing and stock fields from a lookup when the product changes, and keeps the quantities
' and prices in step whenever one of them is validated. Item quantity is batch quantity times
' BatchSize plus extra quantity, and each line price is a unit price times item quantity. Every
' handler works on the shared _cfg.Fields state and ends by refreshing control permissions. Before
' a save, the user must confirm a zero price.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine_Broking.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

#Region " Base Code for CustomMethods "

    ''' <summary>
    ''' Holds the screen's fields and business logic; it is set once in the constructor and read by
    ''' every handler.
    ''' </summary>
    Private _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

    ''' <summary>
    ''' Sets the commission captions to inclusive or exclusive VAT, depending on PriceHasVAT, before
    ''' the user edits.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields

            If .PriceHasVAT = True Then
                .ItemPriceTextBox_Label.Caption = "Commission Inc VAT:*"

                .LinePriceTextBox_Label.Caption = "Commission Line Price Inc VAT:"
            Else
                .ItemPriceTextBox_Label.Caption = "Commission Exc VAT:*"
                .LinePriceTextBox_Label.Caption = "Commission Line Price Exc VAT:"
            End If
        End With

        'Continue Processing
        Return New CustomMethodSuccess()

    End Function

    ''' <summary>
    ''' Loads the chosen product's prices, stock, traffic-light ID and batch size into the fields,
    ''' then resets the quantities and recalculates both line prices.
    ''' </summary>
    Friend Function ProductIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields


            ' With no product selected, all lookup-driven fields are cleared instead of being left
            ' showing the previous product.
            If .ProductIDComboBox.SelectedValue.HasValue Then
                Dim itemResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(.ProductIDComboBox.SelectedValue, .SalesOrderID)

                ' A failed lookup, or one that does not return exactly one row, returns an error
                ' result and stops, so the quantity reset below does not happen.
                If Not itemResult.Success Then Return New CustomMethodError(itemResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrderLine_Broking.Editor\CustomMethods.vb", "ProductIDComboBox_SelectedValueChanged")
                If Not itemResult.IsSingleRow Then Return New CustomMethodSingleRowDataError(itemResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrderLine_Broking.Editor\CustomMethods.vb", "ProductIDComboBox_SelectedValueChanged")

                .ItemListPriceTextBox.Value = itemResult.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.ITEMLISTPRICE)
                .ItemPriceTextBox.Value = itemResult.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE)
                .TotalOutstandingQtyTextBox.Value = itemResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.TOTALOUTSTANDINGQTY)
                .StockQtyTextBox.Value = itemResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.STOCKQTY)
                .StockQtyTrafficLightID = itemResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.STOCKQTYTRAFFICLIGHTID)

                .BrokingItemPriceTextBox.Value = itemResult.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.BROKINGITEMPRICE)

                .BatchSize = itemResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo.Fields.BATCHSIZE)

            Else
                .ItemListPriceTextBox.Value = Nothing
                .ItemPriceTextBox.Value = Nothing
                .TotalOutstandingQtyTextBox.Value = Nothing
                .StockQtyTextBox.Value = Nothing
                .StockQtyTrafficLightID = Nothing
                .BrokingItemPriceTextBox.Value = Nothing
                .BatchSize = Nothing
            End If

            ' Runs after StockQtyTrafficLightID has been set or cleared in either branch.
            _cfg.BusinessLogic.ApplyTrafficLight()

            ' Starts from one loose item and no batches, which keeps the rule 0 × BatchSize + 1 =
            ' 1 for the item quantity.
            .ExtraQtyTextBox.Value = 1
            .ItemQtyTextBox.Value = 1
            .BatchQtyTextBox.Value = 0

            .BrokingLinePriceTextBox.Value = .BrokingItemPriceTextBox.Value * .ItemQtyTextBox.Value
            .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)

        End With


        Return New CustomMethodSuccess()
    End Function
#Region " Click Formula Fields "

    ''' <summary>
    ''' Editing the batch count drops any extra items, so the item quantity becomes whole batches.
    ''' For example, 3 batches of size 10 give 30.
    ''' </summary>
    Friend Function BatchQtyTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            .ExtraQtyTextBox.Value = 0
            .ItemQtyTextBox.Value = .BatchQtyTextBox.Value * .BatchSize + .ExtraQtyTextBox.Value

            .BrokingLinePriceTextBox.Value = .BrokingItemPriceTextBox.Value * .ItemQtyTextBox.Value
            .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)
        End With

        Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Only the broking line price depends on the broking unit price, so the commission line price
    ''' is left unchanged.
    ''' </summary>
    Friend Function BrokingItemPriceTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            .BrokingLinePriceTextBox.Value = .BrokingItemPriceTextBox.Value * .ItemQtyTextBox.Value
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)
        End With

        Return New CustomMethodSuccess()
    End Function
    ''' <summary>
    ''' Keeps the batch count and recomputes the item quantity. For example, 2 batches of 10 plus 5
    ''' extra give 25.
    ''' </summary>
    Friend Function ExtraQtyTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields
            .ItemQtyTextBox.Value = .BatchQtyTextBox.Value * .BatchSize + .ExtraQtyTextBox.Value

            .BrokingLinePriceTextBox.Value = .BrokingItemPriceTextBox.Value * .ItemQtyTextBox.Value
            .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value

            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)
        End With

        Return New CustomMethodSuccess()
    End Function
    ''' <summary>
    ''' Recomputes only the commission line price from the new unit price and the current item
    ''' quantity.
    ''' </summary>
    Friend Function ItemPriceTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields
            .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)
        End With

        Return New CustomMethodSuccess()

    End Function

    ''' <summary>
    ''' Splits the typed item quantity into whole batches and a remainder. For example, 25 items
    ''' with BatchSize 10 give BatchQty 2 and ExtraQty 5.
    ''' </summary>
    Friend Function ItemQtyTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields


            ' Guards against dividing by a zero batch size, and falls back to no batches when the
            ' quantity is not positive, so the whole quantity becomes extra.
            If .BatchSize > 0 AndAlso .ItemQtyTextBox.Value > 0 Then
                ' The / operator produces a fractional result, and Math.Floor keeps only complete
                ' batches: 25 / 10 = 2.5 becomes 2.
                .BatchQtyTextBox.Value = Math.Floor(CDec(.ItemQtyTextBox.Value / .BatchSize))
            Else
                .BatchQtyTextBox.Value = 0
            End If

            .ExtraQtyTextBox.Value = .ItemQtyTextBox.Value - (.BatchQtyTextBox.Value * .BatchSize)
            .BrokingLinePriceTextBox.Value = .BrokingItemPriceTextBox.Value * .ItemQtyTextBox.Value
            .LinePriceTextBox.Value = .ItemPriceTextBox.Value * .ItemQtyTextBox.Value
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Misc, Nothing)
        End With

        Return New CustomMethodSuccess()
    End Function

#End Region

    ''' <summary>
    ''' Runs before saving. Only an item price of exactly zero prompts the user, and any answer
    ''' other than Yes returns a cancel result that stops the save.
    ''' </summary>
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If (.ItemPriceTextBox.Value = 0) Then
                If (MessageBoxHelper.ShowYesNo("Are you sure you want to save this Sales order Line with a zero price?", False) <> DialogResult.Yes) Then Return New CustomMethodCancel()

            End If
        End With

        Return New CustomMethodSuccess()
    End Function
End Class
End Namespace
