Namespace DAL.Silos.BondedStockSummary

  ''' <summary>
  ''' Column names in the summary result. PRODUCTID must match the column ApplyLinq filters on.
  ''' </summary>
  Public Module Fields
    ''' <summary>
    ''' Each value repeats its member name letter for letter, so renaming a result column means
    ''' changing the string here, not just the member name.
    ''' </summary>
    Public CURRENTCLIENTSTOCKQTY As String = "CURRENTCLIENTSTOCKQTY"
    Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
    Public CURRENTTOTALSTOCKQTY As String = "CURRENTTOTALSTOCKQTY"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public ORIGINALPURCHASEQTY As String = "ORIGINALPURCHASEQTY"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENO As String = "PURCHASEORDERLINENO"
    Public ROTATIONNO As String = "ROTATIONNO"
    ''' <summary>
    ''' NEWLOCATIONID and NEWROTATIONNO are columns separate from LOCATIONID and ROTATIONNO.
    ''' </summary>
    Public NEWLOCATIONID As String = "NEWLOCATIONID"
    Public NEWROTATIONNO As String = "NEWROTATIONNO"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    ''' <summary>
    ''' ID is its own column, distinct from PRODUCTID, LOCATIONID and the purchase order IDs.
    ''' </summary>
    Public ID As String = "ID"
  End Module

End Namespace
