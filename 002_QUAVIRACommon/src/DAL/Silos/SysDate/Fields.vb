' Holds the string SYSDATE in a public module field that can be reassigned.
Namespace DAL.Silos.SysDate
Public Module Fields

    Public SYSDATE As String = "SYSDATE"

End Module
End Namespace
