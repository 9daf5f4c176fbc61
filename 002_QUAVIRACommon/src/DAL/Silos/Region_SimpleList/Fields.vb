' Holds four public, assignable string fields, each set to text identical to its own field name.
Namespace DAL.Silos.Region_SimpleList
Public Module Fields

    Public PARENTREGIONID As String = "PARENTREGIONID"
    Public REGIONID As String = "REGIONID"
    Public REGIONNAME As String = "REGIONNAME"
    Public REGIONTYPEID As String = "REGIONTYPEID"
End Module
End Namespace
