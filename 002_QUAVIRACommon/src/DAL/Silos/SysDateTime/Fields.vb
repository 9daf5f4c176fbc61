' Holds the string SYSDATETIME in a public module field that can be reassigned.
Namespace DAL.Silos.SysDateTime
Public Module Fields

    Public SYSDATETIME As String = "SYSDATETIME"

End Module
End Namespace
