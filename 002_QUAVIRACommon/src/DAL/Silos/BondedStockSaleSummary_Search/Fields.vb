' Holds column names as public strings, letting code read row fields by name rather than repeating
' literals.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_Search

  ''' <summary>
  ''' These are ordinary fields, not Const, so each value can be reassigned at run time and is not a
  ''' compile-time constant.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
    Public LOCATIONID As String = "LOCATIONID"
    Public PRODUCTID As String = "PRODUCTID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public ROTATIONNO As String = "ROTATIONNO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
  End Module

End Namespace
