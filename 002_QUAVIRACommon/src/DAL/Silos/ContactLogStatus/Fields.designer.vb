Namespace DAL.Silos.ContactLogStatus
Public Module Fields

    Public CONTACTLOGSTATUSID As String = "CONTACTLOGSTATUSID"
    Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"

End Module
End Namespace
