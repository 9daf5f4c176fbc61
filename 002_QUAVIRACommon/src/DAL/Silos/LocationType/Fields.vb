Namespace DAL.Silos.LocationType

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public LOCATIONTYPEID As String = "LOCATIONTYPEID"
		Public LOCATIONTYPENAME As String = "LOCATIONTYPENAME"

	End Module

End Namespace
