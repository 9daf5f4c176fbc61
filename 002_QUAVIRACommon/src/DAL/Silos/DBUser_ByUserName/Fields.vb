Namespace DAL.Silos.DBUser_ByUserName

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
		Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
		Public ISTEMPORARYPASSWORD As String = "ISTEMPORARYPASSWORD"
		Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
		Public USERNAME As String = "USERNAME"
		Public USERROLEID As String = "USERROLEID"
		Public USERROLENAME As String = "USERROLENAME"

	End Module

End Namespace
