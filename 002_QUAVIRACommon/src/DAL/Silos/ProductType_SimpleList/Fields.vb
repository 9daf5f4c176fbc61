Namespace DAL.Silos.ProductType_SimpleList
''' <summary>
''' ApplyLinq reads ISNOTSELECTION as a non-null Boolean column.
''' </summary>
Public Module Fields

  'simplified shortcuts defined here - add more as necessary

  'add FieldName definitions here
  Public ISNOTSELECTION As String = "ISNOTSELECTION"
  Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
  Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"

End Module
End Namespace
