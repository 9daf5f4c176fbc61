Namespace DAL.Silos.DBUser_List

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CANHAVEADMINPASSWORDRESET As String = "CANHAVEADMINPASSWORDRESET"
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public HASDROPDOWN As String = "HASDROPDOWN"
		Public ISALLLOCKED As String = "ISALLLOCKED"
		Public ISCOMPOSITEACTIVE As String = "ISCOMPOSITEACTIVE"
		Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
		Public ISTESTSYSTEMUSER As String = "ISTESTSYSTEMUSER"
		Public ISWEBUSER As String = "ISWEBUSER"
		Public LASTLOGINDATETIME As String = "LASTLOGINDATETIME"
		Public OFFICEPHONE As String = "OFFICEPHONE"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public USERINITIALS As String = "USERINITIALS"
		Public USERNAME As String = "USERNAME"
		Public USERROLEID As String = "USERROLEID"
		Public USERROLENAME As String = "USERROLENAME"
		Public USERSTATUSNAME As String = "USERSTATUSNAME"

	End Module

End Namespace
