Namespace DAL.Silos.Client_SimpleList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CLIENTID As String = "CLIENTID"
		Public CLIENTNAME As String = "CLIENTNAME"
		Public HASNOCONTACT As String = "HASNOCONTACT"
		Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
		Public ISWWAGENCY As String = "ISWWAGENCY"

	End Module

End Namespace
