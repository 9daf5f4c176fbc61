' Event handlers for a duty-paid sales order line editor, all reading and writing the shared field
' set held in `_cfg`. Picking a product loads prices, stock, batch size and default discount from
' a lookup, then resets the quantities. The quantity, price and discount handlers each recompute
' their dependent fields, then line price as item price times item qty, then margin through
' `CalcMargin`. Before a save the user must confirm a zero price or a margin below the floor.
' After a save, line and order totals are recalculated, and for client type 3 the user may create
' or update a client or group exception price.
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers

Namespace SalesOrderLine_DutyPaid.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared state for every handler: `Fields` carries the editor's controls and values, and
    ''' `BusinessLogic` supplies `ApplyTrafficLight` and `RefreshState`.
    ''' </summary>
    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

  ''' <summary>
  ''' Switches the three price captions between "Inc VAT" and "Exc VAT" according to `PriceHasVAT`;
  ''' only the item and line price captions carry the required-field asterisk.
  ''' </summary>
  Friend Function PostInitialise() As ICustomMethodResult
    With _cfg.Fields

      If .PriceHasVAT Then
        .ItemListPriceTextBox_Label.Caption = "List Price Inc VAT"
        .ItemPriceTextBox_Label.Caption = "Item Price Inc VAT:*"
        .LinePriceTextBox_Label.Caption = "Line Price Inc VAT:*"
      Else
        .ItemListPriceTextBox_Label.Caption = "List Price Exc VAT"
        .ItemPriceTextBox_Label.Caption = "Item Price Exc VAT:*"
        .LinePriceTextBox_Label.Caption = "Line Price Exc VAT:*"
      End If

    End With

    Return New CustomMethodSuccess()

  End Function

  Friend Function ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      If .ProductIDComboBox.SelectedValue.HasValue Then

        ' Lookup keyed by product and sales order; anything other than one successful row returns
        ' an error before any field is changed.
        Dim result As CacheItem = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(.ProductIDComboBox.SelectedValue, .SalesOrderID)

        If Not result.Success Then
          Return New CustomMethodError(result)
        ElseIf Not result.IsSingleRow Then
          Return New CustomMethodSingleRowDataError(result)
        End If

        .ClientPriceID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_LookUpInfo.Fields.CLIENTPRICEID)
        .ItemListPriceTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(SalesOrderLine_LookUpInfo.Fields.ITEMLISTPRICE)
        .ItemPriceTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(SalesOrderLine_LookUpInfo.Fields.ITEMPRICE)
        .TotalOutstandingQtyTextBox.Value = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_LookUpInfo.Fields.TOTALOUTSTANDINGQTY)
        ' For a duty-paid dispatch from bond, stock qty and its traffic light stay empty here;
        ' stock is filled later from the bonded purchase chosen in the rotation number dialog.
        .StockQtyTextBox.Value = If(Not .IsDutyPaidDispatchFromBond, result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_LookUpInfo.Fields.STOCKQTY), Nothing)
        .StockQtyTrafficLightID = If(Not .IsDutyPaidDispatchFromBond, result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_LookUpInfo.Fields.STOCKQTYTRAFFICLIGHTID), Nothing)
        .BatchSize = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_LookUpInfo.Fields.BATCHSIZE)

        .DiscPercentTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(SalesOrderLine_LookUpInfo.Fields.DEFAULTDISCPERCENT)

      Else

        .ClientPriceID = Nothing
        .ItemListPriceTextBox.Value = Nothing
        .ItemPriceTextBox.Value = Nothing
        .TotalOutstandingQtyTextBox.Value = Nothing
        .StockQtyTextBox.Value = Nothing
        .StockQtyTrafficLightID = Nothing
        .BatchSize = Nothing
        .DiscPercentTextBox.Value = Nothing

      End If

      ' Runs after the traffic light ID has been set or cleared, so the indicator matches the new
      ' product or the cleared state.
      _cfg.BusinessLogic.ApplyTrafficLight()
      ' Rotation number and related purchase order line belong to the previous product, so they
      ' are cleared on every product change.
      .DispatchRotationNoTextBox.Value = Nothing
      .RelatedPurchaseOrderLineID = Nothing

      ' Starts at 0 batches plus 1 extra, which agrees with item qty: 0 × BatchSize + 1 = 1.
      .ExtraQtyTextBox.Value = 1
      .ItemQtyTextBox.Value = 1

      .BatchQtyTextBox.Value = 0

      .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)

      ' Margin is recalculated before `RefreshState`, so the refreshed screen sees the new margin.
      CalcMargin(sender, e)

      _cfg.BusinessLogic.RefreshState()

    End With

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Setting a batch count discards any extra units, so item qty becomes whole batches only; for
  ''' example 3 batches of 12 give 36.
  ''' </summary>
  Friend Function BatchQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      .ExtraQtyTextBox.Value = 0

      .ItemQtyTextBox.Value = (.BatchQtyTextBox.Value * .BatchSize) + .ExtraQtyTextBox.Value

      .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)

      CalcMargin(sender, e)

    End With

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' The discount changes the item price only when no client price applies; discount is a fraction,
  ''' so list 20 with 0.15 gives 20 × 0.85 = 17. With a client price, only line price and margin are
  ''' recomputed.
  ''' </summary>
  Friend Function DiscPercentTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      If Not .ClientPriceID.HasValue Then

        .ItemPriceTextBox.Value = (.ItemListPriceTextBox.Value * (1 - .DiscPercentTextBox.Value))

      End If

      .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)

      CalcMargin(sender, e)

    End With

    Return New CustomMethodSuccess()

  End Function

  Friend Function ExtraQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

    ' Item qty is whole batches plus loose units; for example 2 batches of 6 plus 4 extra gives
    ' 16.
    .ItemQtyTextBox.Value = (.BatchQtyTextBox.Value * .BatchSize) + .ExtraQtyTextBox.Value
    .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)
    CalcMargin(sender, e)

  End With

  Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Reverse of the discount handler: without a client price, the discount is derived from the new
  ''' item price.
  ''' </summary>
  Friend Function ItemPriceTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      If Not .ClientPriceID.HasValue Then

        If .ItemListPriceTextBox.Value > 0 Then

          ' The ×100 and /100 cancel out, leaving a fraction; list 20 and price 17 give 1 − 0.85 =
          ' 0.15.
          .DiscPercentTextBox.Value = (((1 - (.ItemPriceTextBox.Value / .ItemListPriceTextBox.Value)) * 100) / 100)

        Else

          ' A list price of zero, negative or empty cannot be divided by, so the discount is
          ' cleared.
          .DiscPercentTextBox.Value = Nothing

        End If

      End If

      .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)

      CalcMargin(sender, e)

    End With

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Splits item qty into whole batches and a remainder.
  ''' </summary>
  Friend Function ItemQtyTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      If .BatchSize > 0 AndAlso .ItemQtyTextBox.Value > 0 Then

        ' `CDec` selects the Decimal overload of `Math.Floor`; 30 units with batch size 12 give
        ' Floor(2.5) = 2 batches.
        .BatchQtyTextBox.Value = Math.Floor(CDec(.ItemQtyTextBox.Value / .BatchSize))

      Else

        .BatchQtyTextBox.Value = 0

      End If

      ' The remainder goes to extra qty: 30 − 2 × 12 = 6. With zero batches, every unit lands in
      ' extra qty.
      .ExtraQtyTextBox.Value = (.ItemQtyTextBox.Value - (.BatchQtyTextBox.Value * .BatchSize))
      .LinePriceTextBox.Value = (.ItemPriceTextBox.Value * .ItemQtyTextBox.Value)

      CalcMargin(sender, e)

    End With

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Runs after the rotation number dialog closes; it links the line to the chosen purchase order
  ''' line, or clears the link when none was chosen.
  ''' </summary>
  Friend Function MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(ByVal sender As Object, ByVal e As EventArgs, ByVal dialogFields As Screens.PurchaseOrderLine_RotationNo.Selector.Fields) As ICustomMethodResult
    With _cfg.Fields

      If dialogFields.PurchaseOrderLineID.HasValue Then

        .DispatchRotationNoTextBox.Value = dialogFields.RotationNo
        .RelatedPurchaseOrderLineID = dialogFields.PurchaseOrderLineID

        ' Bonded stock summary filtered by the selected product and the chosen purchase order
        ' line.
        Dim result = RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.Get(Nothing, Nothing, .ProductIDComboBox.SelectedValue, .RelatedPurchaseOrderLineID)

        If Not result.Success Then
          Return New CustomMethodError(result)
        End If

        ' The `?.` operator skips the field read when `SafeRows` yields Nothing; otherwise the
        ' duty-unpaid quantity of that row becomes stock qty.
        .StockQtyTextBox.Value = Convert.ToInt32(GeneralHelpers.SafeRows(result.Data, 0)?.Field(Of Decimal?)(BondedStockPurchaseSummary_Search.Fields.DUTYUNPAIDQTY))

      Else

        .DispatchRotationNoTextBox.Value = Nothing
        .RelatedPurchaseOrderLineID = Nothing
        .StockQtyTextBox.Value = Nothing

      End If

    End With

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Returning `CustomMethodCancel` stops the save when the user declines either prompt.
  ''' </summary>
  Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields

      'Validate Zero Priced Order Line
      If .ItemPriceTextBox.Value = 0 Then
        ' Only an explicit Yes lets a zero-priced line save; every other answer cancels.
        If Not MessageBoxHelper.ShowYesNo("Are you sure you want to save this Sales Order Line with a zero price?") = DialogResult.Yes Then
          Return New CustomMethodCancel()
        End If
      Else

        'Validate Product against MarginFloor
        If (.MarginPercent < .MarginFloorPercent) Then
          ' Margins are fractions, shown ×100 as percentages, so 0.125 reads as 12.50%; here only
          ' an explicit No cancels. The margin check is skipped for zero-priced lines.
          If MessageBoxHelper.ShowYesNo(
            String.Format("Margin for '{0}' ({1:n2}%) is below Margin Floor ({2:n2}%). Are you sure you want to go ahead with this sale?",
            .ProductIDComboBox.SelectedText, .MarginPercent * 100, .MarginFloorPercent * 100),
            True) = DialogResult.No Then
            Return New CustomMethodCancel()
          End If
        End If

      End If

    End With
    Return New CustomMethodSuccess()
  End Function

  Friend Function Main_PostSave(ByVal sender As Object, ByVal e As EventArgs, ByVal isTabSuccess As Boolean) As ICustomMethodResult
    With _cfg.Fields

      ' Line totals are recalculated first and order totals second; either failure returns an
      ' error before the exception-price steps.
      Dim result As ProcResult = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)

    If Not result.Success Then
      Return New CustomMethodError(result)
    End If

    result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)

    If Not result.Success Then
      Return New CustomMethodError(result)
    End If

    'Client Exception Prices
    If .ClientTypeID = 3 AndAlso .ItemPriceTextBox.Value > 0 Then

      ' Client prices filtered only by client and selected product; every other filter is left as
      ' Nothing.
      Dim exceptionResult = RENNONOR.DataLayer.ClientPrice_List.Get(Nothing, Nothing, .ClientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, .ProductIDComboBox.SelectedValue, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        If Not exceptionResult.Success Then
          Return New CustomMethodError(exceptionResult)
        End If

      ' No existing row means there is no exception price yet, so the user is offered to create
      ' one: a group price if the client has a price group, otherwise a client price.
      If exceptionResult.IsEmpty() Then

        '*** Create Client Exception Price ***'

        'Client Exception Price - Check Group Exception Price
        Dim clientResult = RENNONOR.DataLayer.Client.Get(.ClientID)

        If Not clientResult.Success Then
          Return New CustomMethodError(clientResult)
        ElseIf Not clientResult.IsSingleRow Then
          Return New CustomMethodSingleRowDataError(clientResult)
        End If

        Dim clientPriceGroupID As Integer? = clientResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTPRICEGROUPID)

        If clientPriceGroupID.HasValue Then

          'Client belongs to a Price Group
          If MessageBoxHelper.ShowYesNo("Do you want to create a Group Exception Price for this Product?") = DialogResult.Yes Then

            ' Nothing sits in the ID position where the update below passes an existing group
            ' price ID, so this stores a new group price at the line's item price.
            result = RENNONOR.DataLayer.ClientPriceGroupPrice.Save(clientPriceGroupID, Nothing, .ItemPriceTextBox.Value, .ProductIDComboBox.SelectedValue)

            If Not result.Success Then
              Return New CustomMethodError(result)
            End If

          End If

        Else

          'Client has no Price Group
          If MessageBoxHelper.ShowYesNo("Do you want to create a Client Exception Price for this Product?") = DialogResult.Yes Then

            result = RENNONOR.DataLayer.ClientPrice_Insert.Execute(.ClientID, .ItemPriceTextBox.Value, .ProductIDComboBox.SelectedValue)

            If Not result.Success Then
              Return New CustomMethodError(result)
            End If

          End If

        End If

      Else

        '*** Update Client Exception Price ***'

        If .ItemPriceTextBox.Value <> exceptionResult.Data.Rows(0).Field(Of Decimal?)(ClientPrice_List.Fields.ITEMPRICE) Then

          ' Only when the line's item price differs from the stored one is the user asked to
          ' update. Type 2 rows go to the client's price group; any other type updates the
          ' client's own price row.
          If exceptionResult.Data.Rows(0).Field(Of Integer?)(ClientPrice_List.Fields.CLIENTPRICETYPEID) = 2 Then

            'Group Exception Price
            Dim cResult = RENNONOR.DataLayer.Client.Get(.ClientID)

            If Not cResult.Success Then
              Return New CustomMethodError(cResult)
            ElseIf Not cResult.IsSingleRow Then
              Return New CustomMethodSingleRowDataError(cResult)
            End If

            ' Looks up the group price for the client's current price group and the selected
            ' product.
            Dim gResult = RENNONOR.DataLayer.ClientPriceGroupPrice.Get(cResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTPRICEGROUPID), .ProductIDComboBox.SelectedValue, Nothing, Nothing, Nothing, Nothing)

            If Not gResult.Success Then
              Return New CustomMethodError(gResult)
            End If

            If MessageBoxHelper.ShowYesNo("Do you want to update the Group Exception Price for this Product?") = DialogResult.Yes Then
              ' Re-saves the existing group price row with its own group, ID and product, changing
              ' only the item price.
              result = RENNONOR.DataLayer.ClientPriceGroupPrice.Save(gResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPID), gResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPPRICEID), .ItemPriceTextBox.Value, gResult.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTID))
              If Not result.Success Then
                Return New CustomMethodError(result)
              End If
            End If

          Else

              'Client Exception Price
              If MessageBoxHelper.ShowYesNo("Do you want to update the Client Exception Price for this Product?") = DialogResult.Yes Then
              ' Re-saves the existing client price row with its own client, ID, resale price,
              ' product and reference, changing only the item price.
              result = RENNONOR.DataLayer.ClientPrice.Save(exceptionResult.Data.Rows(0).Field(Of Integer?)(ClientPrice_List.Fields.CLIENTID), exceptionResult.Data.Rows(0).Field(Of Integer?)(ClientPrice_List.Fields.CLIENTPRICEID), exceptionResult.Data.Rows(0).Field(Of Decimal?)(ClientPrice_List.Fields.CLIENTRESALEPRICE), .ItemPriceTextBox.Value, exceptionResult.Data.Rows(0).Field(Of Integer?)(ClientPrice_List.Fields.PRODUCTID), exceptionResult.Data.Rows(0).Field(Of String)(ClientPrice_List.Fields.REFNO))
              If Not result.Success Then
                Return New CustomMethodError(result)
              End If
            End If

          End If

        End If

      End If
      End If
    End With
    Return New CustomMethodSuccess()
  End Function

  ''' <summary>
  ''' Margin as a fraction of item price: price 20 and cost 15 give (20 − 15) / 20 = 0.25. A price
  ''' of zero, negative or empty gives 0, which avoids dividing by zero.
  ''' </summary>
  Private Sub CalcMargin(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields

    If .ItemPriceTextBox.Value > 0 Then

      .MarginPercent = (.ItemPriceTextBox.Value - .ItemCostPrice) / .ItemPriceTextBox.Value

    Else

      .MarginPercent = 0

    End If

    End With
  End Sub

End Class
End Namespace
