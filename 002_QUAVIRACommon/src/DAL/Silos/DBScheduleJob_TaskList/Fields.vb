Namespace DAL.Silos.DBScheduleJob_TaskList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ISIMMEDIATE As String = "ISIMMEDIATE"
		Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
		Public JOBID As String = "JOBID"
		Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
		Public SCHEDULEID As String = "SCHEDULEID"
		Public SCHEDULENAME As String = "SCHEDULENAME"

	End Module

End Namespace
