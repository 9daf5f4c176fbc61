' Names the result columns of the ContactLog_List stored procedure as public module-level strings,
' which ApplyLinq uses to read row fields.
Imports System.Data.SqlClient


Namespace DAL.Silos.ContactLog_List
Public Module Fields
  ''' <summary>
  ''' ApplyLinq reads ACCOUNTMANAGERUID, ACTIONBYUID, ADDEDBYUID, CLIENTID, CONTACTLOGSTATUSID and
  ''' SUPPLIERID as nullable integers, so each must name an integer column of the loaded table.
  ''' </summary>
  Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
  Public ACTIONBYUID As String = "ACTIONBYUID"
  Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
  Public ADDEDBYUID As String = "ADDEDBYUID"
  Public ADDEDDATETIME As String = "ADDEDDATETIME"
  Public CLIENTID As String = "CLIENTID"
  Public COMPANYNAME As String = "COMPANYNAME"
  Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
  Public CONTACTLOGID As String = "CONTACTLOGID"
  Public CONTACTLOGSTATUSID As String = "CONTACTLOGSTATUSID"
  Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
  Public CONTACTNAME As String = "CONTACTNAME"
  Public ISCLIENT As String = "ISCLIENT"
  Public ISSUPPLIER As String = "ISSUPPLIER"
  Public SHORTNOTES As String = "SHORTNOTES"
  Public [SUBJECT] As String = "SUBJECT"
  Public SUPPLIERID As String = "SUPPLIERID"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  Public ACTIONBYUSERDISPLAYNAME As String = "ACTIONBYUSERDISPLAYNAME"
  Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
  Public COMPLETEDBYUSERDISPLAYNAME As String = "COMPLETEDBYUSERDISPLAYNAME"
End Module
End Namespace
