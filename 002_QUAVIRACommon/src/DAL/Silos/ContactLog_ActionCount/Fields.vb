Namespace DAL.Silos.ContactLog_ActionCount

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"

	End Module

End Namespace
