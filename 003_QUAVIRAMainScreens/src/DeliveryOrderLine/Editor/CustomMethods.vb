' Fills a delivery order line editor from the purchase order picked in a selector. When an order
' id is set, the handler loads that order and then its delivery location, and copies the supplier
' name, location name and address, total weight and total cases into the editor's text boxes. With
' no id, those four boxes are cleared instead. The configuration given to the constructor supplies
' both the selected id and the boxes being written.
Imports CloudStreet.WinForms
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DeliveryOrderLine.Editor

    Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set only by the constructor and read by the handler; if Nothing is passed, the handler
        ''' fails when it reads Fields.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Pre-populate Location and Qty etc based on value chosen.  If that value is NULL 
        ''' then wipe Location and Qty etc
        ''' </summary>
        Friend Function RelatedPurchaseOrderIDSelector_TextChanged(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' An empty selector takes the Else branch, which blanks the four boxes.
                If .RelatedPurchaseOrderID.HasValue Then
                    Dim item As DAL.Framework.CacheItem, cname, laddresstext As String, locname As String
                    item = RENNONOR.DataLayer.PurchaseOrder.Get(.RelatedPurchaseOrderID)
                    ' The lookups return at the first failed or non-single-row result, leaving
                    ' every box unchanged, including the price boxes.
                    If Not item.Success Then Return New CustomMethodError(item, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\DeliveryOrderLine.Editor\CustomMethods.vb", "RelatedPurchaseOrderIDSelector_TextChanged")
                    If Not item.IsSingleRow Then Return New CustomMethodSingleRowDataError(item, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\DeliveryOrderLine.Editor\CustomMethods.vb", "RelatedPurchaseOrderIDSelector_TextChanged")
                    cname = item.Data.Rows(0).Field(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME)

                    'Retrieve deliverylocationid address and locationname
                    Dim itDeliveryLocationDetails As DAL.Framework.CacheItem
                    ' The delivery location id comes from the order row as a nullable integer and
                    ' is passed on as it is.
                    itDeliveryLocationDetails = RENNONOR.DataLayer.Location.Get(False, False, item.Data.Rows(0).Field(Of Nullable(Of Integer))(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID), False)
                    If Not itDeliveryLocationDetails.Success Then Return New CustomMethodError(itDeliveryLocationDetails, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\DeliveryOrderLine.Editor\CustomMethods.vb", "RelatedPurchaseOrderIDSelector_TextChanged")
                    If Not itDeliveryLocationDetails.IsSingleRow Then Return New CustomMethodSingleRowDataError(itDeliveryLocationDetails, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\DeliveryOrderLine.Editor\CustomMethods.vb", "RelatedPurchaseOrderIDSelector_TextChanged")
                    locname = itDeliveryLocationDetails.Data.Rows(0).Field(Of String)(Silos.Location.Fields.LOCATIONNAME)
                    laddresstext = itDeliveryLocationDetails.Data.Rows(0).Field(Of String)(Silos.Location.Fields.ADDRESSTEXT)

                    .CollectionLocationTextBox.Value = cname
                    ' For example, a location name "Depot" and address text "1 High St" show as
                    ' two lines: Depot, then 1 High St.
                    .DeliveryLocationTextBox.Value = locname & vbCrLf & laddresstext
                    ' A NULL weight or case count in the row puts Nothing in the box.
                    .ApproxWeightTextBox.Value = item.Data.Rows(0).Field(Of Nullable(Of Decimal))(Silos.PurchaseOrder.Fields.TOTALWEIGHT)
                    .NoOfCasesTextBox.Value = item.Data.Rows(0).Field(Of Nullable(Of Decimal))(Silos.PurchaseOrder.Fields.TOTALCASES)
                Else
                    .CollectionLocationTextBox.Value = Nothing
                    .DeliveryLocationTextBox.Value = Nothing
                    .ApproxWeightTextBox.Value = Nothing
                    .NoOfCasesTextBox.Value = Nothing
                End If
                ' This runs after either branch, so every successful change of selection wipes
                ' both price boxes.
                .LinePriceTextBox.Value = Nothing
                .RedsExcVATTextBox.Value = Nothing
            End With

            ' Reached only when no lookup returned early.
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
