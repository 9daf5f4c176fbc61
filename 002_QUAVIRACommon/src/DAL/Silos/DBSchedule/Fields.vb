Namespace DAL.Silos.DBSchedule

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public SCHEDULEID As String = "SCHEDULEID"
		Public SCHEDULENAME As String = "SCHEDULENAME"
		Public SCHEDULERID As String = "SCHEDULERID"

	End Module

End Namespace
