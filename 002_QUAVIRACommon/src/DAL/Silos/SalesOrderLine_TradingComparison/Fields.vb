' Holds the column names of the trading comparison result set as string fields whose values equal
' their own names, so callers can index rows by a named field instead of a literal. Module members
' are reached without qualification from code that imports the namespace.
Namespace DAL.Silos.SalesOrderLine_TradingComparison
Public Module Fields
    ''' <summary>
    ''' These are Public fields, not constants, so any code can reassign a name at run time and
    ''' every reader in the process sees the change.
    ''' </summary>
    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    ''' <summary>
    ''' The DATE1 and DATE2 fields form matching triples of margin, quantity and sales columns.
    ''' </summary>
    Public DATE1TOTALMARGIN As String = "DATE1TOTALMARGIN"
    Public DATE1TOTALQTY As String = "DATE1TOTALQTY"
    Public DATE1TOTALSALES As String = "DATE1TOTALSALES"
    Public DATE2TOTALMARGIN As String = "DATE2TOTALMARGIN"
    Public DATE2TOTALQTY As String = "DATE2TOTALQTY"
    Public DATE2TOTALSALES As String = "DATE2TOTALSALES"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTAGID As String = "PRODUCTTAGID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public PRODUCERID As String = "PRODUCERID"
    Public FILTERSALELOCATIONID As String = "FILTERSALELOCATIONID"
    Public ISAGENCY As String = "ISAGENCY"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ISVINDIES As String = "ISVINDIES"
    Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
    Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"

End Module
End Namespace
