Namespace DAL.Silos.RemoteServer

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILSIGNATURE As String = "EMAILSIGNATURE"
		Public ISSECURE As String = "ISSECURE"
		Public LOGINPASSWORD As String = "LOGINPASSWORD"
		Public PORT As String = "PORT"
		Public REMOTESERVERNAME As String = "REMOTESERVERNAME"
		Public REMOTESERVERID As String = "REMOTESERVERID"
		Public SERVERNAME As String = "SERVERNAME"
		Public USERNAME As String = "USERNAME"

	End Module

End Namespace
