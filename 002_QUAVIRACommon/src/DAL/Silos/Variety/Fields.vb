' Upper-case Variety field names, declared as public fields rather than Const, so they can be
' reassigned at run time.
Namespace DAL.Silos.Variety
Public Module Fields
    Public PARENTVARIETYID As String = "PARENTVARIETYID"
    Public VARIETYID As String = "VARIETYID"
    Public VARIETYNAME As String = "VARIETYNAME"
    Public ACTIVEPRODUCTCOUNT As String = "ACTIVEPRODUCTCOUNT"
    Public INACTIVEPRODUCTCOUNT As String = "INACTIVEPRODUCTCOUNT"

End Module
End Namespace
