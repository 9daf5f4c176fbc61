Namespace DAL.Silos.EventLog_List

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public BLOCKEDUNTILDATETIME As String = "BLOCKEDUNTILDATETIME"
		Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
		Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
		Public EVENTDATE As String = "EVENTDATE"
		Public EVENTLOGID As String = "EVENTLOGID"
		Public EVENTSECONDS As String = "EVENTSECONDS"
		Public EVENTTYPENAME As String = "EVENTTYPENAME"
		Public FILTEREVENTSTATUSID As String = "FILTEREVENTSTATUSID"
		Public HASDROPDOWN As String = "HASDROPDOWN"
		Public ISBLOCKED As String = "ISBLOCKED"
		Public ISINPROGRESS As String = "ISINPROGRESS"
		Public ISRESETABLE As String = "ISRESETABLE"
		Public ISSCHEDULED As String = "ISSCHEDULED"
		Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
		Public JOBID As String = "JOBID"
		Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
		Public SCHEDULEID As String = "SCHEDULEID"
		Public SCHEDULENAME As String = "SCHEDULENAME"
		Public SCHEDULERID As String = "SCHEDULERID"
		Public SCHEDULERNAME As String = "SCHEDULERNAME"
		Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public USERNAME As String = "USERNAME"

	End Module

End Namespace
