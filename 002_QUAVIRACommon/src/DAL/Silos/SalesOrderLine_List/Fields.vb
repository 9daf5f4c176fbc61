' Holds the column-name strings for the sales order line list, each set to exactly its own
' identifier text. Callers can refer to a name through this module instead of repeating the
' literal.
Namespace DAL.Silos.SalesOrderLine_List

  ''' <summary>
  ''' These are Public variables, not Const. An assignment anywhere changes the value every reader
  ''' sees, and each one stays equal to its own name only while nothing reassigns it.
  ''' </summary>
  Public Module Fields
    Public BROKINGITEMPRICE As String = "BROKINGITEMPRICE"
    Public BROKINGLINEPRICE As String = "BROKINGLINEPRICE"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public DEFAULTDISPATCHSTOCKLOCATIONNAME As String = "DEFAULTDISPATCHSTOCKLOCATIONNAME"
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
    Public DISPATCHQTY As String = "DISPATCHQTY"
    Public HASITEMQTY As String = "HASITEMQTY"
    Public ISDISPATCHCHECKOUT As String = "ISDISPATCHCHECKOUT"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTINVOICENAME As String = "PRODUCTINVOICENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENO As String = "SALESORDERLINENO"
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public FILTERSALELOCATIONID As String = "FILTERSALELOCATIONID"
  End Module

End Namespace
