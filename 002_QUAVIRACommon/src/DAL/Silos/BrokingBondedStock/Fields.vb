' Lists the column names of the BrokingBondedStock data as public String fields, each holding its
' own name as text, so code can refer to a column by a field instead of repeating the literal.
Namespace DAL.Silos.BrokingBondedStock
Public Module Fields
  ''' <summary>
  ''' These are ordinary module variables, not Const, so an assignment anywhere changes the value
  ''' every later reader in the process sees.
  ''' </summary>
  Public BATCHSIZE As String = "BATCHSIZE"
  Public BROKINGBONDEDSTOCKID As String = "BROKINGBONDEDSTOCKID"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public COMMISSIONEXCVAT As String = "COMMISSIONEXCVAT"
  Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
  Public ITEMPRICEEXCVAT As String = "ITEMPRICEEXCVAT"
  Public ITEMQTY As String = "ITEMQTY"
  Public LOCATIONID As String = "LOCATIONID"
  Public LOCATIONNAME As String = "LOCATIONNAME"
  Public NOTES As String = "NOTES"
  Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
  Public PRODUCTID As String = "PRODUCTID"
  Public ROTATIONNO As String = "ROTATIONNO"
  Public SALESORDERLINEID As String = "SALESORDERLINEID"
  Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public TOTALBROKINGCLIENTVALUE As String = "TOTALBROKINGCLIENTVALUE"
  Public TOTALSELLINGVALUE As String = "TOTALSELLINGVALUE"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
