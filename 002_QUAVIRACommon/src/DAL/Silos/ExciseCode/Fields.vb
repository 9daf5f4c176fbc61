' Holds column names as public string fields. Each field's value is the same text as its own name,
' so callers can refer to columns without typing the string.
Namespace DAL.Silos.ExciseCode
Public Module Fields


    Public EXCISECODE As String = "EXCISECODE"
    Public EXCISECODEID As String = "EXCISECODEID"
    Public EXCISERATE As String = "EXCISERATE"
    Public EXCISECATEGORYNAME As String = "EXCISECATEGORYNAME"
    Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public ISNOTZERODUTY As String = "ISNOTZERODUTY"


End Module
End Namespace
