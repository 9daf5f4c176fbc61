' Gives shared column-name strings for log DataRows, so code such as the ApplyLinq filter reads
' columns by a common name instead of repeating literals; each value is its own member name.
Namespace DAL.Silos.WooCommerceImport_Log

Public Module Fields
   Public CANADDSALESORDER As String = "CANADDSALESORDER"
   Public CANRETRY As String = "CANRETRY"
   Public CLIENTID As String = "CLIENTID"
   Public CLIENTNAME As String = "CLIENTNAME"
   Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
   Public ERRORMESSAGE As String = "ERRORMESSAGE"
   Public HASCLIENT As String = "HASCLIENT"
   Public HASERROR As String = "HASERROR"
   Public HASSALESORDER As String = "HASSALESORDER"
   Public IMPORTDATETIME As String = "IMPORTDATETIME"
   Public ISCLIENTRECEIPTSUCCESS As String = "ISCLIENTRECEIPTSUCCESS"
   Public ISCLIENTSUCCESS As String = "ISCLIENTSUCCESS"
   ''' <summary>
   ''' ApplyLinq reads this column as Boolean when filtering on current errors, so a DBNull here
   ''' makes that filter throw.
   ''' </summary>
   Public ISCURRENTERROR As String = "ISCURRENTERROR"
   Public ISINVOICECONTACTSUCCESS As String = "ISINVOICECONTACTSUCCESS"
   Public ISRETRY As String = "ISRETRY"
   Public ISSALESORDERSUCCESS As String = "ISSALESORDERSUCCESS"
   Public LOGID As String = "LOGID"
   Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
   Public SALELOCATIONID As String = "SALELOCATIONID"
   Public SALESORDERID As String = "SALESORDERID"
   Public SALESORDERLINETEXT As String = "SALESORDERLINETEXT"
   Public SALESORDERNO As String = "SALESORDERNO"
   Public SALESORDERWOOCOMMERCEID As String = "SALESORDERWOOCOMMERCEID"
   ''' <summary>
   ''' ApplyLinq reads this column as Integer? and compares it with the requested
   ''' SalesOrderWooCommerceNo.
   ''' </summary>
   Public SALESORDERWOOCOMMERCENO As String = "SALESORDERWOOCOMMERCENO"
   Public STOCKTYPENAME As String = "STOCKTYPENAME"
   Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
   Public WOOCOMMERCECREATEDDATETIME As String = "WOOCOMMERCECREATEDDATETIME"
End Module

End Namespace
