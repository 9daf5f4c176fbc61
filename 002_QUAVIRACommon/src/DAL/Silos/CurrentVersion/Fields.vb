Namespace DAL.Silos.CurrentVersion

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public BUILDVERSION As String = "BUILDVERSION"
		Public MAJORVERSION As String = "MAJORVERSION"
		Public MINORVERSION As String = "MINORVERSION"

	End Module

End Namespace
