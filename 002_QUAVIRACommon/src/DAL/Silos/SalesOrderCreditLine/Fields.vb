' Holds the upper-case column names of the sales order credit line result table as public string
' variables, so code reading rows refers to each column by name from one place.
' CacheItem.ApplyLinq uses four of these names as its filter columns.
Namespace DAL.Silos.SalesOrderCreditLine
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    ''' <summary>
    ''' Used together with CREDITTYPEID, SALESORDERCREDITLINEID and SALESORDERID as the filter
    ''' columns in CacheItem.ApplyLinq, where the matching key properties have the same names.
    ''' </summary>
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CREDITITEMPRICE As String = "CREDITITEMPRICE"
    Public CREDITITEMQTY As String = "CREDITITEMQTY"
    Public CREDITITEMSUMMARYTEXT As String = "CREDITITEMSUMMARYTEXT"
    Public CREDITLINEPRICEEXCVAT As String = "CREDITLINEPRICEEXCVAT"
    Public CREDITLINEPRICEINCVAT As String = "CREDITLINEPRICEINCVAT"
    Public CREDITLINEPRICEVAT As String = "CREDITLINEPRICEVAT"
    Public CREDITTYPEID As String = "CREDITTYPEID"
    Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
    Public ISCANCELLED As String = "ISCANCELLED"
    Public ISCONFIRMED As String = "ISCONFIRMED"
    Public NOTES As String = "NOTES"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public PRICEHASVAT As String = "PRICEHASVAT"
    Public PRIVATENOTES As String = "PRIVATENOTES"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public ROTATIONNO As String = "ROTATIONNO"
    Public SALESORDERCREDITLINEID As String = "SALESORDERCREDITLINEID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public VATRATE As String = "VATRATE"

End Module
End Namespace
