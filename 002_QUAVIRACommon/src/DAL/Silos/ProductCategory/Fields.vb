' Holds the column names of the ProductCategory result table, used as keys for DataRow field
' access such as ApplyLinq's filter.
Namespace DAL.Silos.ProductCategory

    Public Module Fields
        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
        Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public ACTIVEPRODUCTCOUNT As String = "ACTIVEPRODUCTCOUNT"
        Public INACTIVEPRODUCTCOUNT As String = "INACTIVEPRODUCTCOUNT"
    End Module

End Namespace
