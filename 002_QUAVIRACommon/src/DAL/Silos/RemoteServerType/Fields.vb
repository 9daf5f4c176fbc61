' Holds nine public, assignable string fields, each set to text identical to its own name, so any
' code can change their values.
Imports QUAVIRA.Common.Helpers
Imports Newtonsoft.Json

Namespace DAL.Silos.RemoteServerType
Public Module Fields

    Public ADMINNAME As String = "ADMINNAME"
    Public ISFILESERVER As String = "ISFILESERVER"
    Public ISMAILSERVER As String = "ISMAILSERVER"
    Public SEPARATORCHAR As String = "SEPARATORCHAR"
    Public SERVERTYPEID As String = "SERVERTYPEID"
    Public SERVERTYPENAME As String = "SERVERTYPENAME"
    Public ISBLOB As String = "ISBLOB"
    Public ISEMAIL As String = "ISEMAIL"
    Public ISFTP As String = "ISFTP"
End Module
End Namespace
