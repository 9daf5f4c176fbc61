Namespace DAL.Silos.ErrorLog_SQLTimeoutList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public EVENTNAME As String = "EVENTNAME"
		Public FROMDATETIME As String = "FROMDATETIME"
		Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
		Public TIMEOUTCOUNT As String = "TIMEOUTCOUNT"

	End Module

End Namespace
