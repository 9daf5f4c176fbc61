' Holds three named strings, each equal to its own field name, in a public module.
Option Explicit On
Option Infer Off

Imports System

Namespace DAL.Silos.Address_SalesOrderInvoiceList
Public Module Fields

  Public ADDRESSID As String = "ADDRESSID"
  Public SALESORDERID As String = "SALESORDERID"
  Public SHORTADDRESS As String = "SHORTADDRESS"
End Module
End Namespace
