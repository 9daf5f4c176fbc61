' Names the supplier-list result columns as shared strings. ApplyLinq reads ISACTIVE,
' SUPPLIERTYPEID and CURRENCYID through these names to filter cached rows, so each must match a
' column the stored procedure returns.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.Base
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Supplier_List

  Public Module Fields

    Public ISACTIVE As String = "ISACTIVE"
    Public SHORTADDRESSTEXT As String = "SHORTADDRESSTEXT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
    Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"
    Public AWRSCODE As String = "AWRSCODE"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public CURRENCYID As String = "CURRENCYID"

  End Module

End Namespace
