' Column names read from location-by-stock-type result rows; ApplyLinq uses ISACTIVE to filter
' cached rows.
Namespace DAL.Silos.Location_ByStockType
  Public Module Fields
    Public INBONDDELIVERY As String = "INBONDDELIVERY"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public ISACTIVE As String = "ISACTIVE"
    Public CANDUTYPAIDDISPATCHFROMBOND As String = "CANDUTYPAIDDISPATCHFROMBOND"
  End Module
End Namespace
