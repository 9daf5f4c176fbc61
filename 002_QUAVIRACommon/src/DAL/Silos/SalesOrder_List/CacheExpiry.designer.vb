Option Strict On
Option Explicit On

Imports System.Data.SqlTypes

Namespace DAL.Silos.SalesOrder_List
Public Class CacheExpiry
End Class
End Namespace
