' Holds the single column-name constant, equal to its identifier.
Namespace DAL.Silos.ServerEdition
Public Module Fields
    Public SERVEREDITION As String = "SERVEREDITION"
End Module
End Namespace
