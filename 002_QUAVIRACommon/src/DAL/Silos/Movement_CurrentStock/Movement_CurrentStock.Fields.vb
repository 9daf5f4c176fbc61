' Names the columns of the current-stock data as strings equal to their own names.
' CacheItem.ApplyLinq reads the flag and ID columns through these when it filters MasterData, so
' each value must exactly match a column name in that table.
Option Strict Off
Option Explicit On

Namespace DAL.Silos.Movement_CurrentStock
    ''' <summary>
    ''' The members are Public fields, not constants, so any code can reassign them, and a change
    ''' alters which column ApplyLinq reads.
    ''' </summary>
    Public Module Fields
        Public CURRENTSTOCKID As String = "CURRENTSTOCKID"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
        Public ISFINEWINE As String = "ISFINEWINE"
        Public ISORGANIC As String = "ISORGANIC"
        Public ISSPARKLING As String = "ISSPARKLING"
        Public ISSTOCKITEM As String = "ISSTOCKITEM"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
        Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
        Public PRODUCTTAGID As String = "PRODUCTTAGID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public STOCKQTY As String = "STOCKQTY"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public ISVEGAN As String = "ISVEGAN"
        Public ISVEGETARIAN As String = "ISVEGETARIAN"

    End Module
End Namespace
