' Defines a product cache key and the column-name strings used for product data. CacheItem extends
' the framework cache item with a nullable ProductID and turns it into SqlParameter lists on
' demand. LinqParameters is built from SQLParameters, so both always carry the same single
' ProductID entry. The Fields module holds one string per product column, and each value equals
' its identifier.
Option Strict On
Option Explicit On
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Product
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nullable, so a key can be built with no product; the Nothing value is passed to
    ''' CreateParameter as it stands.
    ''' </summary>
    Public Property ProductID As Integer?

    ''' <summary>
    ''' Each read builds a new list and calls CreateParameter again, so the parameter holds
    ''' ProductID's value at the time of reading, and changing a returned list does not affect later
    ''' reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            ' Input-only Int parameter named "ProductID"; it is the sole entry, so the list always
            ' has exactly one element.
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ProductID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Exposed separately from SQLParameters but holds the same content; it is a second fresh list,
    ''' so callers may add to it without touching SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            ' Copies the elements of a freshly built SQLParameters list, which itself calls
            ' CreateParameter once more.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Base construction runs first, then the key is set, so the base constructor never sees
    ''' ProductID.
    ''' </summary>
    Public Sub New(ProductID As Integer?)
        MyBase.new()
        Me.ProductID = ProductID
    End Sub

End Class

''' <summary>
''' Column-name constants for product rows; for example, Fields.RRP is the string "RRP".
''' </summary>
Public Module Fields

    Public AGE120DAYS As String = "AGE120DAYS"
    Public AGE30DAYS As String = "AGE30DAYS"
    Public AGE365DAYS As String = "AGE365DAYS"
    Public AGE60DAYS As String = "AGE60DAYS"
    Public AGE90DAYS As String = "AGE90DAYS"
    Public AGEOLDERDAYS As String = "AGEOLDERDAYS"
    Public ALLOWSPLITCASETRANSFER As String = "ALLOWSPLITCASETRANSFER"
    Public BARCODECASENO As String = "BARCODECASENO"
    Public BARCODENO As String = "BARCODENO"
    Public BONDEDPRICE As String = "BONDEDPRICE"
    Public COLOURID As String = "COLOURID"
    Public DELIVERYLEADTIMEDAYS As String = "DELIVERYLEADTIMEDAYS"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMDELIVERYCOST As String = "ITEMDELIVERYCOST"
    Public LONGTASTINGNOTE As String = "LONGTASTINGNOTE"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTURL As String = "PRODUCTURL"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public PRODUCTWEIGHT As String = "PRODUCTWEIGHT"
    Public REGIONID As String = "REGIONID"
    Public RETAILPRICE As String = "RETAILPRICE"
    Public RRP As String = "RRP"
    Public SHORTTASTINGNOTE As String = "SHORTTASTINGNOTE"
    Public TOTALSTOCKQTY As String = "TOTALSTOCKQTY"
    Public TRADEPRICE As String = "TRADEPRICE"
    Public VATTYPEID As String = "VATTYPEID"
    Public ISAGENCY As String = "ISAGENCY"
    Public ISPENDING As String = "ISPENDING"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ISVINDIES As String = "ISVINDIES"
    Public ISWEBALWAYS As String = "ISWEBALWAYS"
    Public ISWEBIFSTOCK As String = "ISWEBIFSTOCK"
    Public VINTAGE As String = "VINTAGE"
    Public ISWEBBONDED As String = "ISWEBBONDED"
    Public ISWEBDUTYPAID As String = "ISWEBDUTYPAID"

    ''' <summary>
    ''' Names from here on cover price IDs, supplier and duty values, requirement flags and counts
    ''' rather than the descriptive product columns above.
    ''' </summary>
    Public PRODUCTITEMCOSTCOUNT As String = "PRODUCTITEMCOSTCOUNT"
    Public BONDEDPRODUCTPRICEID As String = "BONDEDPRODUCTPRICEID"
    Public RETAILPRODUCTPRICEID As String = "RETAILPRODUCTPRICEID"
    Public TRADEPRODUCTPRICEID As String = "TRADEPRODUCTPRICEID"
    Public SUPPLIERPRICEID As String = "SUPPLIERPRICEID"
    Public HASMULTIPLESUPPLIERPRICE As String = "HASMULTIPLESUPPLIERPRICE"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public SUPPLIERITEMPRICETEXT As String = "SUPPLIERITEMPRICETEXT"
    Public PRODUCERSHORTNOTES As String = "PRODUCERSHORTNOTES"
    Public EXCISECODE As String = "EXCISECODE"
    Public ISPRODUCTCATEGORYREQ As String = "ISPRODUCTCATEGORYREQ"
    Public DUTYITEMPRICE As String = "DUTYITEMPRICE"
    Public ISSTRENGTHREQ As String = "ISSTRENGTHREQ"
    Public ISVOLUMEREQ As String = "ISVOLUMEREQ"
    Public CLIENTPRICECOUNT As String = "CLIENTPRICECOUNT"
    Public CANBEBOTTLED As String = "CANBEBOTTLED"

End Module

End Namespace
