' Names the upper-case stock target columns as module-level strings, each holding its own name, so
' code can refer to columns without literals.
Option Strict Off
Namespace DAL.Silos.StockTarget
Public Module Fields
    ''' <summary>
    ''' These are variables, not constants, so any code may reassign them.
    ''' </summary>
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
    Public DEFAULTSTOCKLOCATIONID As String = "DEFAULTSTOCKLOCATIONID"
    Public LOCATIONID As String = "LOCATIONID"
    Public MAXQTY As String = "MAXQTY"
    Public MINQTY As String = "MINQTY"
    Public PRODUCTID As String = "PRODUCTID"
    Public SALESDAYS As String = "SALESDAYS"
    Public STOCKQTY As String = "STOCKQTY"
    Public STOCKTARGETID As String = "STOCKTARGETID"
    Public LAST90DAYSALESQTY As String = "LAST90DAYSALESQTY"
    Public ROWVERSIONID As String = "ROWVERSIONID"
End Module
End Namespace
