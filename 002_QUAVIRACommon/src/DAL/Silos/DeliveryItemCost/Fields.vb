' Holds the column-name strings used for delivery item cost rows, each field set to its own name.
Namespace DAL.Silos.DeliveryItemCost
Public Module Fields
    Public DELIVERYITEMCOSTID As String = "DELIVERYITEMCOSTID"
    Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
    Public ITEMCOST As String = "ITEMCOST"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
End Module
End Namespace
