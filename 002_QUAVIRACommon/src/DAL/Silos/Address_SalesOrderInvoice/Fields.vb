' Holds twelve named strings, each equal to its own field name. They are Public module variables
' rather than constants, so any code that imports the namespace can reassign them at run time.
Option Explicit On
Option Infer Off

Imports System

Namespace DAL.Silos.Address_SalesOrderInvoice
Public Module Fields

  Public ADDRESS1 As String = "ADDRESS1"
  Public ADDRESS2 As String = "ADDRESS2"
  Public ADDRESS3 As String = "ADDRESS3"
  Public ADDRESSID As String = "ADDRESSID"
  Public COUNTRY As String = "COUNTRY"
  Public COUNTY As String = "COUNTY"
  Public ISMAINDELIVERYADDRESS As String = "ISMAINDELIVERYADDRESS"
  Public ISMAININVOICEADDRESS As String = "ISMAININVOICEADDRESS"
  Public POSTCODE As String = "POSTCODE"
  Public POSTCODEURL As String = "POSTCODEURL"
  Public SALESORDERID As String = "SALESORDERID"
  Public TOWN As String = "TOWN"
End Module
End Namespace
