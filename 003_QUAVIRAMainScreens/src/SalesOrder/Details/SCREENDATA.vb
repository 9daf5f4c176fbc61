' Tracks the cache handles behind the sales order screen and its six combo-box lists, and reports
' whether they are still usable. IsValid checks the main handle first, then each list handle that
' has been set, each against its own data-layer class. The first handle found missing or expired
' is cleared, and the call returns False at once without checking the handles after it. Callers
' share this state through the module-level properties.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module SCREENDATA
    ''' <summary>
    ''' The main handle is required: while it is Nothing, IsValid returns False.
    ''' </summary>
    Public Property CacheItem As CacheItem
    ''' <summary>
    ''' The combo-box handles are optional, and one left as Nothing is skipped rather than failing
    ''' validation.
    ''' </summary>
    Public Property DispatchLocationIDComboBox_CACHEITEM As CacheItem
    Public Property InvoiceAddressIDComboBox_CACHEITEM As CacheItem
    Public Property OrderContactIDComboBox_CACHEITEM As CacheItem
    Public Property DeliveryMethodIDComboBox_CACHEITEM As CacheItem
    Public Property DeliveryAddressIDComboBox_CACHEITEM As CacheItem
    Public Property DeliveryContactIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' An expiry equal to Date.Now counts as expired. Or evaluates both operands, so
        ' CacheExists runs even when the time test already fails.
        If Not RENNONOR.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Example: the main handle is valid and only this handle is set, but it has expired. It is
        ' cleared and False is returned. On the next call it is Nothing and is skipped, so True
        ' can result.
        If DispatchLocationIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Location_ByStockType.CacheExists(DispatchLocationIDComboBox_CACHEITEM.CacheItemID) Or DispatchLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DispatchLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If InvoiceAddressIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheExists(InvoiceAddressIDComboBox_CACHEITEM.CacheItemID) Or InvoiceAddressIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                InvoiceAddressIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If OrderContactIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Contact_SimpleList.CacheExists(OrderContactIDComboBox_CACHEITEM.CacheItemID) Or OrderContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OrderContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DeliveryMethodIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.DeliveryMethod_List.CacheExists(DeliveryMethodIDComboBox_CACHEITEM.CacheItemID) Or DeliveryMethodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DeliveryMethodIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DeliveryAddressIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheExists(DeliveryAddressIDComboBox_CACHEITEM.CacheItemID) Or DeliveryAddressIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DeliveryAddressIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DeliveryContactIDComboBox_CACHEITEM IsNot Nothing Then
            ' Uses the same Contact_SimpleList check as the order contact handle, but clears only
            ' its own property.
            If Not RENNONOR.DataLayer.Contact_SimpleList.CacheExists(DeliveryContactIDComboBox_CACHEITEM.CacheItemID) Or DeliveryContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DeliveryContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
