' Column names for product sub-category rows; CacheItem filters on the two ID columns.
Namespace DAL.Silos.ProductSubCategory
Public Module Fields
	Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
	Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
	Public PRODUCTSUBCATEGORYNAME As String = "PRODUCTSUBCATEGORYNAME"
	Public ACTIVEPRODUCTCOUNT As String = "ACTIVEPRODUCTCOUNT"
	Public INACTIVEPRODUCTCOUNT As String = "INACTIVEPRODUCTCOUNT"
End Module
End Namespace
