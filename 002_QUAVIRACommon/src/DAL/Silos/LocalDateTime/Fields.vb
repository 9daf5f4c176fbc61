Namespace DAL.Silos.LocalDateTime

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public LOCALDATETIME As String = "LOCALDATETIME"

	End Module

End Namespace
