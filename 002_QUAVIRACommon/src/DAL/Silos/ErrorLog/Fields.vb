Namespace DAL.Silos.ErrorLog

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ERRORLOGID As String = "ERRORLOGID"
		Public ERRORNO As String = "ERRORNO"
		Public ERRORTYPEID As String = "ERRORTYPEID"
		Public ISERROR As String = "ISERROR"
		Public MAJORVERSION As String = "MAJORVERSION"
		Public MINORVERSION As String = "MINORVERSION"
		Public USERNAME As String = "USERNAME"
		Public WEBUSERNAME As String = "WEBUSERNAME"

	End Module

End Namespace
