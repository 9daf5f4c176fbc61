' Column names of the invalid-correction result set, used as keys when reading DataRow fields.
' ApplyLinq reads PRODUCTID to filter rows, so that name must match a column the stored procedure
' returns.
Namespace DAL.Silos.StocktakeItem_InvalidCorrectionList
    Public Module Fields
        Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public TOTALITEMQTYDIFFERENCE As String = "TOTALITEMQTYDIFFERENCE"
        Public INVALIDQTY As String = "INVALIDQTY"
        Public TOTALDUTYPAIDPURCHASEQTY As String = "TOTALDUTYPAIDPURCHASEQTY"
        Public TOTALDUTYPAIDSTOCKQTY As String = "TOTALDUTYPAIDSTOCKQTY"
        Public TOTALCORRECTEDDUTYPAIDSTOCKQTY As String = "TOTALCORRECTEDDUTYPAIDSTOCKQTY"
    End Module
End Namespace
