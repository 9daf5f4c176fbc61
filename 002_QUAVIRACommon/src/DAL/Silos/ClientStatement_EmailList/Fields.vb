' Holds the result column names as public string fields, each equal to its own name.
Namespace DAL.Silos.ClientStatement_EmailList
Public Module Fields
    Public CLIENTSTATEMENTID As String = "CLIENTSTATEMENTID"
    Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
End Module
End Namespace
