' Names the columns of the retry-list result set; ApplyLinq filters on SALESORDERWOOCOMMERCEID.
Namespace DAL.Silos.WooCommerceImport_LogRetryList

Public Module Fields
   Public CLIENTID As String = "CLIENTID"
   Public INVOICECONTACTID As String = "INVOICECONTACTID"
   Public ISCLIENTRECEIPTSUCCESS As String = "ISCLIENTRECEIPTSUCCESS"
   Public ISCLIENTSUCCESS As String = "ISCLIENTSUCCESS"
   Public ISINVOICECONTACTSUCCESS As String = "ISINVOICECONTACTSUCCESS"
   Public ISSALESORDERLINESUCCESS As String = "ISSALESORDERLINESUCCESS"
   Public ISSALESORDERSUCCESS As String = "ISSALESORDERSUCCESS"
   Public SALESORDERID As String = "SALESORDERID"
   ''' <summary>
   ''' Must match the procedure's column name, or row.Field throws during filtering.
   ''' </summary>
   Public SALESORDERWOOCOMMERCEID As String = "SALESORDERWOOCOMMERCEID"
   Public WOOCOMMERCELINEITEMCOUNT As String = "WOOCOMMERCELINEITEMCOUNT"
End Module

End Namespace
