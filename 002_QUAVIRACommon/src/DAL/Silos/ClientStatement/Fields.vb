' Column names of the ClientStatement table and the vwClientStatement view, each held as a public
' string whose value matches its name, for naming columns when reading query results.
Namespace DAL.Silos.ClientStatement
Public Module Fields

  'TableName: ClientStatement
  '---------------------------------------
  'List of fieldnames in database : to be used in DB interaction
  Public ADDRESSTEXT As String = "ADDRESSTEXT"
  ''' <summary>
  ''' The values are written in upper case; DataTable column lookup by name is case-insensitive
  ''' unless the table sets CaseSensitive, so these names still find columns stored in other casing.
  ''' </summary>
  Public AGE30DAYS As String = "AGE30DAYS"
  Public AGE60DAYS As String = "AGE60DAYS"
  Public AGE90DAYS As String = "AGE90DAYS"
  Public AGECURRENT As String = "AGECURRENT"
  Public AGEOLDERDAYS As String = "AGEOLDERDAYS"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public CLIENTSTATEMENTID As String = "CLIENTSTATEMENTID"
  Public CLIENTTYPEID As String = "CLIENTTYPEID"
  Public DIRECTDEBITSCHEDULETYPEID As String = "DIRECTDEBITSCHEDULETYPEID"
  Public ISSENT As String = "ISSENT"
  Public LOCATIONID As String = "LOCATIONID"
  Public NOTES As String = "NOTES"
  Public RECEIPTTOTAL As String = "RECEIPTTOTAL"
  Public SALETOTAL As String = "SALETOTAL"
  Public SENTDATETIME As String = "SENTDATETIME"
  Public STATEMENTBALANCE As String = "STATEMENTBALANCE"
  Public STATEMENTDATE As String = "STATEMENTDATE"
  Public STATEMENTNO As String = "STATEMENTNO"
  Public STATEMENTNOTEXT As String = "STATEMENTNOTEXT"
  Public SUBTITLETEXT As String = "SUBTITLETEXT"


  'TableName: vwClientStatement
  '---------------------------------------
  'List of fieldnames in database : to be used in DB interaction
  Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
  ''' <summary>
  ''' The fields from here down come from the view and are not part of the ClientStatement table
  ''' list above.
  ''' </summary>
  Public ISWWAGENCY As String = "ISWWAGENCY"
  Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
  Public LASTSALELOCATIONID As String = "LASTSALELOCATIONID"
  Public HASPOSITIVESTATEMENTBALANCE As String = "HASPOSITIVESTATEMENTBALANCE"
  Public HASSTATEMENTCONTACT As String = "HASSTATEMENTCONTACT"

End Module
End Namespace
