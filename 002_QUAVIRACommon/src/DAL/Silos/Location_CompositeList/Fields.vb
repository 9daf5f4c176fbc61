' Column names read from composite location list rows.
Namespace DAL.Silos.Location_CompositeList
  Public Module Fields
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
  End Module
End Namespace
