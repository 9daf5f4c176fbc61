Namespace DAL.Silos.DBScheduleJob

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public BACKUPFILEFOLDER As String = "BACKUPFILEFOLDER"
		Public FROMDATABASENAME As String = "FROMDATABASENAME"
		Public FROMSERVERSHORTNAME As String = "FROMSERVERSHORTNAME"
		Public ISIMMEDIATE As String = "ISIMMEDIATE"
		Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
		Public JOBID As String = "JOBID"
		Public JOBNAME As String = "JOBNAME"
		Public OPERATIONSUBTYPEID As String = "OPERATIONSUBTYPEID"
		Public PARAMETERTEXT As String = "PARAMETERTEXT"
		Public REQUESTEDBYUID As String = "REQUESTEDBYUID"
		Public TODATABASENAME As String = "TODATABASENAME"

	End Module

End Namespace
