Namespace DAL.Silos.ContactLog

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ACTIONBYUID As String = "ACTIONBYUID"
		Public ACTIONBYUSERINITIALS As String = "ACTIONBYUSERINITIALS"
		Public ACTIONDATE As String = "ACTIONDATE"
		Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
		Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
		Public ADDEDBYUID As String = "ADDEDBYUID"
		Public ADDEDBYUSERINITIALS As String = "ADDEDBYUSERINITIALS"
		Public ADDEDDATETIME As String = "ADDEDDATETIME"
		Public CLIENTID As String = "CLIENTID"
		Public CLIENTNAME As String = "CLIENTNAME"
		Public COMPLETEDBYUID As String = "COMPLETEDBYUID"
		Public COMPLETEDBYUSERINITIALS As String = "COMPLETEDBYUSERINITIALS"
		Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
		Public CONTACTLOGID As String = "CONTACTLOGID"
		Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
		Public CONTACTNAME As String = "CONTACTNAME"
		Public NOTES As String = "NOTES"
		Public PRIORITYSORTORDER As String = "PRIORITYSORTORDER"
		Public SHORTNOTES As String = "SHORTNOTES"
		Public SUBJECT As String = "SUBJECT"
		Public SUPPLIERID As String = "SUPPLIERID"
		Public SUPPLIERNAME As String = "SUPPLIERNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module

End Namespace
