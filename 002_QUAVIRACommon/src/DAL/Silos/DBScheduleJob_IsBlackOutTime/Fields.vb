Namespace DAL.Silos.DBScheduleJob_IsBlackOutTime

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ISBLACKOUTTIME As String = "ISBLACKOUTTIME"

	End Module

End Namespace
