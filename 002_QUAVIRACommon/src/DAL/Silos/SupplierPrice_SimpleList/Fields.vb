' Names the columns of the SupplierPrice_SimpleList result as public string fields.
' CacheItem.ApplyLinq reads ISACTIVE, PRODUCTID, STOCKTYPEID and SUPPLIERID by these names when it
' filters rows.
Namespace DAL.Silos.SupplierPrice_SimpleList
    Public Module Fields

#Region " Fields "

        Public BATCHPRICE As String = "BATCHPRICE"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public ISACTIVE As String = "ISACTIVE"
        Public PRODUCTID As String = "PRODUCTID"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERPRICETEXT As String = "SUPPLIERPRICETEXT"
        Public SUPPLIERQUOTEID As String = "SUPPLIERQUOTEID"

#End Region

    End Module
End Namespace
