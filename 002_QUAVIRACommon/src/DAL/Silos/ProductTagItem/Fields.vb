' Column names of product tag item rows.
Namespace DAL.Silos.ProductTagItem
Public Module Fields
	Public PRODUCTID As String = "PRODUCTID"
	Public PRODUCTTAGID As String = "PRODUCTTAGID"
	Public SORTORDER As String = "SORTORDER"
End Module
End Namespace
