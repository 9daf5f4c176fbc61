Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.Base
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Supplier

  ''' <summary>
  ''' Column names of a single supplier record. Each value is spelled exactly like its member, and
  ''' code that reads a result column by name depends on these strings.
  ''' </summary>
  Public Module Fields

    ''' <summary>
    ''' Gives each supplier column one shared string, so code that names a column uses a member the
    ''' compiler checks rather than a repeated literal; the module holds no logic or other state.
    ''' </summary>
    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    Public BANKACCOUNTNO As String = "BANKACCOUNTNO"
    Public BANKADDRESS As String = "BANKADDRESS"
    Public BANKNAME As String = "BANKNAME"
    Public BANKSORTCODE As String = "BANKSORTCODE"
    Public CLIENTID As String = "CLIENTID"
    Public CONTACTCOUNT As String = "CONTACTCOUNT"
    Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
    ''' <summary>
    ''' Module members can be used without the module name wherever this namespace is imported, so
    ''' short names such as COUNTRY or TOWN may need writing as Fields.COUNTRY if another imported
    ''' type has a member with the same name.
    ''' </summary>
    Public COUNTRY As String = "COUNTRY"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public CURRENCYID As String = "CURRENCYID"
    Public ISACTIVE As String = "ISACTIVE"
    Public MAINADDRESSID As String = "MAINADDRESSID"
    Public NOTES As String = "NOTES"
    Public OPERATIONCOUNTRYID As String = "OPERATIONCOUNTRYID"
    Public POSTCODE As String = "POSTCODE"
    Public SAGEREF As String = "SAGEREF"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERSHORTNAME As String = "SUPPLIERSHORTNAME"
    Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
    Public TOWN As String = "TOWN"
    Public VATCOUNTRYID As String = "VATCOUNTRYID"
    Public VATNO As String = "VATNO"
    ''' <summary>
    ''' The entries are alphabetical apart from this last one, and their order has no effect because
    ''' each value is reached only through its member name.
    ''' </summary>
    Public AWRSCODE As String = "AWRSCODE"

  End Module

End Namespace
