Namespace DAL.Silos.EventLog

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
		Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
		Public NOTES As String = "NOTES"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module

End Namespace
