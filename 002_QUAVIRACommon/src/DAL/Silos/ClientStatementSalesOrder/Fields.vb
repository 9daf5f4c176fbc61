Namespace DAL.Silos.ClientStatementSalesOrder
''' <summary>
''' Column-name constants for ClientStatementSalesOrder rows; each string must match its database
''' column exactly, so it changes only with the schema.
''' </summary>
Public Module Fields

  'TableName: ClientStatementSalesOrder
  '---------------------------------------
  'List of fieldnames in database : to be used in DB interaction
  Public CLIENTSTATEMENTID As String = "CLIENTSTATEMENTID"
  Public INVOICEDATE As String = "INVOICEDATE"
  Public NETTOTALINCVAT As String = "NETTOTALINCVAT"
  Public SALESORDERID As String = "SALESORDERID"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public UNALLOCATEDAMT As String = "UNALLOCATEDAMT"

End Module
End Namespace
