' Holds the TITLEID and TITLENAME names as public module-level strings.
Option Explicit On

Namespace DAL.Silos.Title
Public Module Fields

  Public TITLEID As String = "TITLEID"
  Public TITLENAME As String = "TITLENAME"

End Module
End Namespace
