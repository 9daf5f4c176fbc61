' Lists the column names of a bonded pick list record as public strings. Each value equals its
' field name, so callers can name columns by symbol instead of by retyped literals.
Namespace DAL.Silos.BondedPickList
Public Module Fields

    '' ''<WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc(ConstantFieldData, "rowstyle=""3"">">
    Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"
    ''' <summary>
    ''' These are fields rather than Const values, so each name is read at run time.
    ''' </summary>
    Public BONDEDPICKLISTTYPEID As String = "BONDEDPICKLISTTYPEID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CONFIRMEDBYUID As String = "CONFIRMEDBYUID"
    Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
    Public FROMLOCATIONID As String = "FROMLOCATIONID"
    Public RELATEDPURCHASEORDERID As String = "RELATEDPURCHASEORDERID"
    Public RELATEDSALESORDERID As String = "RELATEDSALESORDERID"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    Public TOLOCATIONID As String = "TOLOCATIONID"
    Public ISNOTTOUNIT As String = "ISNOTTOUNIT"
    Public CLIENTFULLADDRESS As String = "CLIENTFULLADDRESS"
    ''' <summary>
    ''' HASCLIENT sits beside CLIENTID, and HASRELATEDBONDEDPICKLIST sits beside
    ''' RELATEDBONDEDPICKLISTID.
    ''' </summary>
    Public HASCLIENT As String = "HASCLIENT"
    Public CLIENTCONTACTSHORTNAME As String = "CLIENTCONTACTSHORTNAME"
    Public CLIENTCONTACTEMAILADDRESS As String = "CLIENTCONTACTEMAILADDRESS"
    Public CLIENTCONTACTPHONE As String = "CLIENTCONTACTPHONE"
    Public ISCONFIRMEDDUTYPAYMENT As String = "ISCONFIRMEDDUTYPAYMENT"
    Public NOTES As String = "NOTES"
    Public RELATEDBONDEDPICKLISTID As String = "RELATEDBONDEDPICKLISTID"
    Public HASRELATEDBONDEDPICKLIST As String = "HASRELATEDBONDEDPICKLIST"
    Public ISCBSBONDEDREDEMPTION As String = "ISCBSBONDEDREDEMPTION"
    ''' <summary>
    ''' This reference name is separate from BONDEDPICKLISTID, the key column that CacheItem sends
    ''' as "BondedPickListID".
    ''' </summary>
    Public BONDEDPICKLISTREF As String = "BONDEDPICKLISTREF"
    '' ''</WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc>

End Module
End Namespace
