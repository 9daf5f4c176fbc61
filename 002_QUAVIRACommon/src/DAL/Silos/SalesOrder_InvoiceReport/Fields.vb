' Holds the invoice report's column names as public strings, each equal to its own name.
Namespace DAL.Silos.SalesOrder_InvoiceReport
Public Module Fields
Public EXCVAT As String = "EXCVAT"
Public INCVAT As String = "INCVAT"
Public SALESORDERID As String = "SALESORDERID"
Public TOTALTYPE As String = "TOTALTYPE"
Public VAT As String = "VAT"
End Module
End Namespace
