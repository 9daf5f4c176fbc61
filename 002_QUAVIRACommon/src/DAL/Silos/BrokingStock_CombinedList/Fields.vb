' Holds the column names of the procedure's result set as strings, so that in-memory code reads
' columns by one shared name. ApplyLinq takes CLIENTID, LOCATIONID, PRODUCTID and VINTAGE from
' here to filter cached rows.
Namespace DAL.Silos.BrokingStock_CombinedList
''' <summary>
''' Each value must equal a column name the procedure returns, since DataRow.Field looks columns up
''' by name.
''' </summary>
Public Module Fields

    Public BATCHSIZE As String = "BATCHSIZE"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMMISSIONEXCVAT As String = "COMMISSIONEXCVAT"
    Public ITEMPRICEEXCVAT As String = "ITEMPRICEEXCVAT"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public [ROTATIONNO] As String = "ROTATIONNO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public STOCKQTY As String = "STOCKQTY"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public TOTALBROKINGCLIENTVALUE As String = "TOTALBROKINGCLIENTVALUE"
    Public TOTALSELLINGVALUE As String = "TOTALSELLINGVALUE"
    Public [VINTAGE] As String = "VINTAGE"
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public FILTERREGIONID As String = "FILTERREGIONID"
    Public PARENTREGIONNAME As String = "PARENTREGIONNAME"
    Public SUBREGIONNAME As String = "SUBREGIONNAME"
    Public SUBSUBREGIONNAME As String = "SUBSUBREGIONNAME"

End Module
End Namespace
