Namespace DAL.Silos.DayOfWeek

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public DAYOFWEEKID As String = "DAYOFWEEKID"
		Public DAYOFWEEKNAME As String = "DAYOFWEEKNAME"

	End Module

End Namespace
