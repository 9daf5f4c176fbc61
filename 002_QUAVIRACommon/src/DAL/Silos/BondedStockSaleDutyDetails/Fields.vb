Option Explicit On
Option Strict On

Namespace DAL.Silos.BondedStockSaleDutyDetails

''' <summary>
''' Column names in the duty procedure's result set. Renaming one here needs the same change in the
''' procedure output.
''' </summary>
Public Module Fields

''' <summary>
''' Each field's value is identical to its name, so a column lookup by field reads the same column
''' as a lookup by the literal text, and a rename must change both.
''' </summary>
Public  CLIENTNAME As String = "CLIENTNAME"
Public  EXCISECODE As String = "EXCISECODE"
Public  ITEMPRICE As String = "ITEMPRICE"
Public  ITEMQTY As String = "ITEMQTY"
Public  LINEPRICE As String = "LINEPRICE"
Public  LOCATIONNAME As String = "LOCATIONNAME"
''' <summary>
''' This column and SALESORDERLINEID are two separate columns, so reading one never yields the
''' other's value.
''' </summary>
Public  ORIGINALSALESORDERLINEID As String = "ORIGINALSALESORDERLINEID"
Public  ORIGINALSALESORDERLINENOTEXT As String = "ORIGINALSALESORDERLINENOTEXT"
Public  PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
Public  PRODUCTID As String = "PRODUCTID"
Public  PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
Public  PRODUCTVOLUME As String = "PRODUCTVOLUME"
Public  SALESORDERID As String = "SALESORDERID"
Public  SALESORDERLINEID As String = "SALESORDERLINEID"
Public  TRANSACTIONDATETIME As String = "TRANSACTIONDATETIME"
Public  ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
Public  TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
''' <summary>
''' This column is kept apart from SALESORDERID, just as the line-level original and current IDs
''' are.
''' </summary>
Public  ORIGINALSALESORDERID As String = "ORIGINALSALESORDERID"
Public  SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"

End Module

End Namespace
