Namespace DAL.Silos.SQLUser_Missing

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public USERNAME As String = "USERNAME"

	End Module

End Namespace
