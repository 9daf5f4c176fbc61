' Names the columns of the duty-details result, so callers can read DataTable rows by a shared
' name instead of a literal.
Namespace DAL.Silos.BondedStockPurchaseDutyDetails

''' <summary>
''' Each value equals its member name. These are Public fields rather than Const, so their values
''' can be reassigned at run time.
''' </summary>
Public Module Fields
    Public EXCISECODE As String = "EXCISECODE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public ORIGINALPURCHASEORDERLINEID As String = "ORIGINALPURCHASEORDERLINEID"
    Public ORIGINALPURCHASEORDERLINENOTEXT As String = "ORIGINALPURCHASEORDERLINENOTEXT"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TRANSACTIONDATETIME As String = "TRANSACTIONDATETIME"

    ''' <summary>
    ''' Two more column names, kept apart from the alphabetical set above.
    ''' </summary>
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module

End Namespace
