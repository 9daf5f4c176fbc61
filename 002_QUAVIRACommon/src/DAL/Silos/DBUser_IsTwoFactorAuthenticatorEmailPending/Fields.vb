Namespace DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
		Public DBUSERID As String = "DBUSERID"
		Public EMAILADDRESS As String = "EMAILADDRESS"

	End Module

End Namespace
