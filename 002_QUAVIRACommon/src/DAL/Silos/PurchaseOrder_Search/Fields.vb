' Column names of the search result table. ApplyLinq reads SUPPLIERID by this name; these are
' public mutable fields, so reassigning one changes every lookup.
Namespace DAL.Silos.PurchaseOrder_Search
    Public Module Fields
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
        Public STOCKTYPENAME As String = "STOCKTYPENAME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TOTALEXCVAT As String = "TOTALEXCVAT"
    End Module
End Namespace
