' Confirms a bonded pick list and sets up its details screen. PostInitialise runs first, after the
' screen loads. It picks the default stock filters and derives MovementTypeID and LocationID from
' the pick list type. The confirm button handler then runs one data-layer procedure per type. For
' duty-only types it also recalculates the new order's totals. After that it repopulates current
' stock, reloads the screen unfiltered and reports the result. A confirmed duty-only purchase then
' offers a follow-on redemption pick list in the Editor dialog.
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BondedPickList.Details
Public Class CustomMethods
  Inherits CloudStreet.WinForms.Base.CustomMethods

  ''' <summary>
  ''' Shared by both methods: they read and write its Fields and filter flag, and the confirm
  ''' handler reloads through it.
  ''' </summary>
  Dim _cfg As Configuration

#Region " Constructor "

  Friend Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#End Region

  ''' <summary>
  ''' Sets the default filter checkboxes and the movement and location fields. It always returns
  ''' success.
  ''' </summary>
  Friend Function PostInitialise() As ICustomMethodResult

    With _cfg.Fields
      ' A confirmed list and a type 9 list start with both filters off. A list with a nonzero
      ' RelatedBondedPickListID, such as one spawned by the confirm handler below, starts with
      ' only the not-zero filter on. Any other list starts with only the has-stock filter on.
      If .ConfirmedByUID.HasValue = True Then
        .HasStockFilterCheckBox.IsChecked = False
        .IsNotZeroFilterCheckBox.IsChecked = False
      Else
        If .BondedPickListTypeID = 9 Then
          .HasStockFilterCheckBox.IsChecked = False
          .IsNotZeroFilterCheckBox.IsChecked = False
        ElseIf .RelatedBondedPickListID <> 0 Then
          .HasStockFilterCheckBox.IsChecked = False
          .IsNotZeroFilterCheckBox.IsChecked = True
        Else
          .HasStockFilterCheckBox.IsChecked = True
          .IsNotZeroFilterCheckBox.IsChecked = False
        End If
      End If
      ' Marks the filters as applied, so the checkbox states set above take effect.
      _cfg.IsFilterButtonClicked = True

      ' Types 2, 6 and any unlisted ID match no case, so MovementTypeID and LocationID keep their
      ' prior values.
      Select Case .BondedPickListTypeID

        Case 1 ' 1 = OurBondedTransfer
          .MovementTypeID = 26
          .LocationID = .ToLocationID

        Case 4 ' 4 = OurDutyPaidRedemption
          .MovementTypeID = 29
          .LocationID = .ToLocationID

        Case 9 ' 9 = OurBottling
          .MovementTypeID = 32
          .LocationID = .ToLocationID

        Case 5 ' 5 = ClientBondedTransfer
          .MovementTypeID = 25
          .LocationID = .ToLocationID

        ' Both client redemption types take their location from the source; the other mapped types
        ' use the destination.
        Case 8 ' 8 = ClientDutyPaidRedemption
          .MovementTypeID = 23
          .LocationID = .FromLocationID

        Case 7 ' 7 = ClientBondedRedemption
          .MovementTypeID = 21
          .LocationID = .FromLocationID

      End Select

    End With

    Return New CustomMethodSuccess

  End Function

  ''' <summary>
  ''' Returns Cancel if the user declines, or Error, Validation or SingleRowDataError at the first
  ''' failing step. Otherwise it returns Success. Steps that already succeeded are not undone by
  ''' this method.
  ''' </summary>
  Friend Function ConfirmBondedStockPickListButton_Click(ByVal sender As Object, e As EventArgs) As ICustomMethodResult

    With _cfg.Fields
      ' Only an explicit No cancels; any other dialog result goes ahead.
      If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to confirm this Pick List?") = DialogResult.No Then Return New CustomMethodCancel

      Dim result As ProcResult
      Dim SuccessMessage As String = String.Empty

      Select Case .BondedPickListTypeID
        Case 1 ' 1 = OurBondedTransfer
          result = RENNONOR.DataLayer.BondedPickList_OurBondedTransfer.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

        Case 2 ' 2 = OurDutyOnlyPurchase
          result = RENNONOR.DataLayer.BondedPickList_OurDutyOnlyPurchase.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)
          ' For type 2 the procedure's ReturnValue carries the new purchase order ID, which the
          ' following calls need.
          If result.ReturnValue Is Nothing Then Return New CustomMethodValidation("PurchaseOrderID cannot be NULL")

          Dim newPurchaseOrderID As Integer? = result.ReturnValue

          ' Recalc the Duty for this Purchase Order
          result = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(newPurchaseOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          ' Recalc the Purchase Order Totals
          result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(newPurchaseOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          ' fetch the Purchase Order number if we are creating Related documents for this Pick List
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(newPurchaseOrderID)
          If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)
          If Not cacheItem.IsSingleRow Then Return New CustomMethodSingleRowDataError(cacheItem)

          ' Stored on the fields, and the order number is appended to the message shown after
          ' confirming.
          .RelatedPurchaseOrderID = newPurchaseOrderID
          SuccessMessage += String.Format("Duty Only Purchase Order No {0} has been created.", cacheItem.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT))

        Case 4 ' 4 = OurDutyPaidRedemption
          result = RENNONOR.DataLayer.BondedPickList_OurDutyPaidRedemption.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

        Case 9 ' 9 = OurBottling
          result = RENNONOR.DataLayer.BondedPickList_OurBottling.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

        Case 5 ' 5 = ClientBondedTransfer
          result = RENNONOR.DataLayer.BondedPickList_ClientBondedTransfer.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

        Case 6 ' 6 = ClientDutyOnlySale
          result = RENNONOR.DataLayer.BondedPickList_ClientDutyOnlySale.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)
          ' For type 6 the ReturnValue carries the new sales order ID. Here the order is fetched
          ' before its totals are recalculated, the reverse of the type 2 order.
          If result.ReturnValue Is Nothing Then Return New CustomMethodValidation("SalesOrderID cannot be NULL")

          Dim newSalesOrderID As Integer? = result.ReturnValue

          ' fetch the Sales Order number if we are creating Related documents for this Pick List
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.SalesOrder.Get(newSalesOrderID)
          If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)
          If Not cacheItem.IsSingleRow Then Return New CustomMethodSingleRowDataError(cacheItem)

          ' Recalc the Duty for this Sales Order
          result = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(newSalesOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          ' Recalc the Sales Order Totals
          result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(newSalesOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          .RelatedSalesOrderID = newSalesOrderID
          SuccessMessage += String.Format("Duty Only Sales Order No {0} has been created.", cacheItem.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALESORDERNOTEXT))

        Case 7 ' 7 = ClientBondedRedemption
          result = RENNONOR.DataLayer.BondedPickList_ClientBondedRedemption.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

        Case 8 ' 8 = ClientDutyPaidRedemption
          result = RENNONOR.DataLayer.BondedPickList_ClientDutyPaidRedemption.Execute(.BondedPickListID)
          If Not result.Success Then Return New CustomMethodError(result)

      End Select

      ' Update Stock amounts
      result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(LocationID:=.FromLocationID)
      ' Runs for every type, including IDs matched by no case above. The destination stock is
      ' refreshed only when ToLocationID is set.
      If Not result.Success Then Return New CustomMethodError(result)

      If .ToLocationID IsNot Nothing Then
        result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(LocationID:=.ToLocationID)
        If Not result.Success Then Return New CustomMethodError(result)
      End If

      ' Reload the screen before showing the message, so it already shows the confirmed state:
      ' as PostInitialise does for a confirmed list, all rows unfiltered.
      .HasStockFilterCheckBox.IsChecked = False
      .IsNotZeroFilterCheckBox.IsChecked = False
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

      ' With no extra text, the message is "The Pick List has been confirmed" with no full stop.
      ' For type 2 it becomes "The Pick List has been confirmed.", a blank line, then "Duty Only
      ' Purchase Order No N has been created."
      SuccessMessage = String.Format("The Pick List has been confirmed{0}",
                            If(SuccessMessage.Length > 0, String.Format(".{0}{1}{2}", vbCrLf, vbCrLf, SuccessMessage), ""))
      CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(SuccessMessage)

      ' A confirmed duty-only purchase opens the Editor dialog to create a redemption pick list
      ' linked back to this one.
      If .BondedPickListTypeID = 2 Then
        ' With a ClientID, the new list is type 8 with no destination location. Without one, it is
        ' type 4 with ToLocationID 3. RelatedBondedPickListID links the new list back to this one.
        Dim cellInfo = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(
                             GetType(Editor.Configuration),
                             New Editor.SpawnParameters With {.BondedPickListTypeID = If(_cfg.Fields.ClientID IsNot Nothing, 8, 4),
                                                              .ClientID = _cfg.Fields.ClientID,
                                                              .FromLocationID = _cfg.Fields.FromLocationID,
                                                              .ToLocationID = If(_cfg.Fields.ClientID Is Nothing, 3, CType(Nothing, Integer?)),
                                                              .RelatedBondedPickListID = _cfg.Fields.BondedPickListID})

        Dim editorFields As Editor.Fields = CType(cellInfo.Fields, Editor.Fields)
        ' The new list's details screen opens only if the dialog was not cancelled and the editor
        ' produced a BondedPickListID.
        If cellInfo.Result <> DialogResult.Cancel And editorFields.BondedPickListID Is Nothing = False Then
          MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.BondedPickList.Details.Configuration),
                                  New QUAVIRA.Main.Screens.BondedPickList.Details.SpawnParameters With {.BondedPickListID = editorFields.BondedPickListID})
        End If
      End If

    End With

    Return New CustomMethodSuccess

  End Function

End Class
End Namespace
