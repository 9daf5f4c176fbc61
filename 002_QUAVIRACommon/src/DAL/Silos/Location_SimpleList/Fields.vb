Namespace DAL.Silos.Location_SimpleList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"

	End Module

End Namespace
