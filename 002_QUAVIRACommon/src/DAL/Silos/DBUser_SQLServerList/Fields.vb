Namespace DAL.Silos.DBUser_SQLServerList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public DBUSERID As String = "DBUSERID"
		Public ISALLPASSWORDRESETEMAILPENDING As String = "ISALLPASSWORDRESETEMAILPENDING"
		Public USERNAME As String = "USERNAME"

	End Module

End Namespace
