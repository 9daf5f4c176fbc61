' Column names of the stock type result rows. ApplyLinq reads its filter columns by these names,
' so those names must match the columns the stored procedure returns.
Namespace DAL.Silos.StockType
Public Module Fields
  Public ISNOTBROKINGBONDED As String = "ISNOTBROKINGBONDED"
  Public ISNOTDUTYONLY As String = "ISNOTDUTYONLY"
  Public ISPURCHASEORDER As String = "ISPURCHASEORDER"
  Public STOCKTYPEID As String = "STOCKTYPEID"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public ISDUTYONLYORBROKINGDUTYPAID As String = "ISDUTYONLYORBROKINGDUTYPAID"
  Public ISNOTBONDEDINBONDDELIVERY As String = "ISNOTBONDEDINBONDDELIVERY"
  Public ISDUTYPAIDORBONDED As String = "ISDUTYPAIDORBONDED"
End Module
End Namespace
