Namespace DAL.Silos.DBUser_IsAllPasswordResetEmailPending

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"

	End Module

End Namespace
