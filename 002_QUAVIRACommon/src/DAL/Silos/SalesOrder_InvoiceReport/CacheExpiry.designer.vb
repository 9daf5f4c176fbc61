Option Strict On
Option Explicit On

Imports System.Data.SqlTypes

Namespace DAL.Silos.SalesOrder_InvoiceReport
Public Class CacheExpiry
End Class
End Namespace
