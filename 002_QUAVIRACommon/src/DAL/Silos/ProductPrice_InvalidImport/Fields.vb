' Holds nine public string fields, each initialised to its own name, which gives callers one
' shared spelling for these field names; they are variables, so they can be reassigned.
Namespace DAL.Silos.ProductPrice_InvalidImport
  Public Module Fields
#Region " Fields "
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ROWNO As String = "ROWNO"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public RRP As String = "RRP"
    Public PRODUCTPRICEID As String = "PRODUCTPRICEID"
#End Region
  End Module
End Namespace
