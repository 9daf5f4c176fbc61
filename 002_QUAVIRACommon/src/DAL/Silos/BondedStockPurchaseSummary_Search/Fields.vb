' Column names of the search procedure's result table. ApplyLinq filters on LOCATIONID, PRODUCTID
' and PURCHASEORDERLINEID by these names, so they must match the columns that are returned.
Namespace DAL.Silos.BondedStockPurchaseSummary_Search

    Public Module Fields

        Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"

        Public LOCATIONID As String = "LOCATIONID"

        Public PRODUCTID As String = "PRODUCTID"

        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"

        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"

        Public ROTATIONNO As String = "ROTATIONNO"

        Public STOCKTYPENAME As String = "STOCKTYPENAME"

        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"

        Public DUTYUNPAIDQTY As String = "DUTYUNPAIDQTY"

    End Module

End Namespace
