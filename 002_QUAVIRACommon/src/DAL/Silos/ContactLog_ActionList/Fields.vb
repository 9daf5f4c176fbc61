' Column names for ContactLog_ActionList rows. ApplyLinq passes the account manager, action-by,
' client and supplier names to row.Field, so each string must match a column in the returned
' result set.
Namespace DAL.Silos.ContactLog_ActionList
    Public Module Fields
        ''' <summary>
        ''' These are Public fields, not constants, so code elsewhere can reassign them at run time
        ''' and change which column every later lookup reads.
        ''' </summary>
        Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
        Public ACTIONBYUID As String = "ACTIONBYUID"
        Public ACTIONDATE As String = "ACTIONDATE"
        Public ACTIONFILTERID As String = "ACTIONFILTERID"
        Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public CLIENTID As String = "CLIENTID"
        Public COMPANYNAME As String = "COMPANYNAME"
        Public CONTACTLOGID As String = "CONTACTLOGID"
        Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
        Public CONTACTNAME As String = "CONTACTNAME"
        Public ISCLIENT As String = "ISCLIENT"
        Public ISSUPPLIER As String = "ISSUPPLIER"
        Public SHORTNOTES As String = "SHORTNOTES"
        Public SUBJECT As String = "SUBJECT"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ACTIONBYUSERINITIALS As String = "ACTIONBYUSERINITIALS"
        Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    End Module
End Namespace
