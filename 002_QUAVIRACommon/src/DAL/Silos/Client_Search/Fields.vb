' Names the columns of the client search result table; ApplyLinq reads the ID, type and flag
' columns by these names when filtering cached rows.
Namespace DAL.Silos.Client_Search

    ''' <summary>
    ''' These are assignable Public fields, not constants, so changing one changes the column every
    ''' later filter reads.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTTYPEID As String = "CLIENTTYPEID"
        Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISNOTANONYMOUS As String = "ISNOTANONYMOUS"
        Public KEYCONTACTEMAIL As String = "KEYCONTACTEMAIL"
        Public KEYCONTACTNAME As String = "KEYCONTACTNAME"
        Public SAGEREF As String = "SAGEREF"
        Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
        Public ISWWAGENCY As String = "ISWWAGENCY"
        Public ISWOOCOMMERCE As String = "ISWOOCOMMERCE"
        Public PARENTCLIENTTYPEID As String = "PARENTCLIENTTYPEID"
        Public MAINDELIVERYSHORTADDRESS As String = "MAINDELIVERYSHORTADDRESS"
    End Module

End Namespace
