Namespace DAL.Silos.LoginSession

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ADDEDDATETIME As String = "ADDEDDATETIME"
		Public PROCESSID As String = "PROCESSID"
		Public SESSIONID As String = "SESSIONID"

	End Module

End Namespace
