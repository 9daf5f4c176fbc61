Namespace DAL.Silos.DBUser_ForcedLogOut

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
		Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
		Public LOGOUTNOTES As String = "LOGOUTNOTES"

	End Module

End Namespace
