' Column names of the summary result table, which ApplyLinq uses to read the filter columns from
' each row.
Namespace DAL.Silos.BondedStockSaleSummary
Public Module Fields

    Public BATCHSIZE As String = "BATCHSIZE"
    Public LOCATIONID As String = "LOCATIONID"
    Public ROTATIONNO As String = "ROTATIONNO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENO As String = "SALESORDERLINENO"
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public HASSTOCK As String = "HASSTOCK"

End Module
End Namespace
