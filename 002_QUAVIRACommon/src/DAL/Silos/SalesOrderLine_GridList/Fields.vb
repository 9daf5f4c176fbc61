' Names the fields of the sales order line grid list as strings, so callers can look up DataTable
' columns by these values instead of typed-in text. Each value is its own name in upper case.
Namespace DAL.Silos.SalesOrderLine_GridList
Public Module Fields

    ''' <summary>
    ''' These are Public fields, not Const, so code can reassign one at run time, and every lookup
    ''' that uses it would then ask for a different column.
    ''' </summary>
    Public BATCHSIZE As String = "BATCHSIZE"
    Public BROKINGITEMPRICE As String = "BROKINGITEMPRICE"
    Public BROKINGLINEPRICE As String = "BROKINGLINEPRICE"
    Public ITEMLISTPRICE As String = "ITEMLISTPRICE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public MAGICNO As String = "MAGICNO"
    Public NOTES As String = "NOTES"
    Public PRODUCTID As String = "PRODUCTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENO As String = "SALESORDERLINENO"
    Public SHORTNOTES As String = "SHORTNOTES"
    Public VOUCHERNOTEXT As String = "VOUCHERNOTEXT"
    Public REQUESTEDQTY As String = "REQUESTEDQTY"
    Public SHORTQTY As String = "SHORTQTY"
    Public WOOCOMMERCEID As String = "WOOCOMMERCEID"
    Public WOOCOMMERCEVOUCHERNO As String = "WOOCOMMERCEVOUCHERNO"
    Public DISPATCHROTATIONNO As String = "DISPATCHROTATIONNO"
    Public RELATEDPURCHASEORDERLINEID As String = "RELATEDPURCHASEORDERLINEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public HASGIFTVOUCHER As String = "HASGIFTVOUCHER"
    Public ISBONDED As String = "ISBONDED"
    Public ISBROKING As String = "ISBROKING"
    Public ISDUTYPAIDANDHASNOGIFTVOUCHER As String = "ISDUTYPAIDANDHASNOGIFTVOUCHER"

End Module
End Namespace
