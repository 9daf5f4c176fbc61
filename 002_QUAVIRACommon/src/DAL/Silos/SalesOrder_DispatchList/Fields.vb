' Lists the column names of the dispatch list result set, which the dispatch list cache item uses
' to read row values when filtering in memory. Each value must equal a column the procedure
' returns. They are public fields rather than constants, so they can be reassigned at run time.
Namespace DAL.Silos.SalesOrder_DispatchList

Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
    Public ISDISPATCHCHECKOUT As String = "ISDISPATCHCHECKOUT"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
    Public SCHEDULEDDISPATCHDATE As String = "SCHEDULEDDISPATCHDATE"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public FILTERSALELOCATIONID As String = "FILTERSALELOCATIONID"
    Public DELIVERYMETHODNAME As String = "DELIVERYMETHODNAME"
    Public DELIVERYMETHODID As String = "DELIVERYMETHODID"

End Module

End Namespace
