' Column names for product type rows, kept as public module strings so callers read DataTable
' fields by a shared name rather than by literals.
Namespace DAL.Silos.ProductType
Public Module Fields

  'simplified shortcuts defined here - add more as necessary

  'add FieldName definitions here
  Public DEFAULTCLIENTBATCHSIZE As String = "DEFAULTCLIENTBATCHSIZE"
  Public DEFAULTDELIVERYLEADTIME As String = "DEFAULTDELIVERYLEADTIME"
  Public DEFAULTSUPPLIERBATCHSIZE As String = "DEFAULTSUPPLIERBATCHSIZE"
  Public ISSTOCKITEM As String = "ISSTOCKITEM"
  ''' <summary>
  ''' ApplyLinq filters on this column, so the name must match the column returned by
  ''' usp_GetProductType.
  ''' </summary>
  Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
  Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
  Public SORTORDER As String = "SORTORDER"
  Public ACTIVEPRODUCTCOUNT As String = "ACTIVEPRODUCTCOUNT"
  Public INACTIVEPRODUCTCOUNT As String = "INACTIVEPRODUCTCOUNT"
  Public ISPRODUCTCATEGORYREQ As String = "ISPRODUCTCATEGORYREQ"
  Public ISSTRENGTHREQ As String = "ISSTRENGTHREQ"
  Public ISVOLUMEREQ As String = "ISVOLUMEREQ"

End Module
End Namespace
