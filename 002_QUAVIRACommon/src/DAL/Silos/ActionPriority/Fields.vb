' Holds the ActionPriority column names as public string fields, each set to its own name.
Namespace DAL.Silos.ActionPriority
    Public Module Fields
        Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
        Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
    End Module
End Namespace
