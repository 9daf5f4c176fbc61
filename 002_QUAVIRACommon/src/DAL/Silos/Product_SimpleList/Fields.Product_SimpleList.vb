' Names the columns of product simple-list rows; ApplyLinq reads ISNOTSELECTION and PRODUCTTYPEID
' through these when filtering cached tables.
Namespace DAL.Silos.Product_SimpleList
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTSELECTION As String = "ISNOTSELECTION"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public HASSUPPLIERPRICE As String = "HASSUPPLIERPRICE"
End Module
End Namespace
