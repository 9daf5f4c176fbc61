Namespace DAL.Silos.UnauthorisedSession

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public APPNAME As String = "APPNAME"
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public LOGINDATETIME As String = "LOGINDATETIME"
		Public LOGINNAME As String = "LOGINNAME"
		Public MACHINENAME As String = "MACHINENAME"
		Public PROCESSID As String = "PROCESSID"
		Public SQLSESSIONID As String = "SQLSESSIONID"
		Public USERNAME As String = "USERNAME"

	End Module

End Namespace
