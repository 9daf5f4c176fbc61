Namespace DAL.Silos.Location_List

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CANDUTYPAIDDISPATCHFROMBOND As String = "CANDUTYPAIDDISPATCHFROMBOND"
		Public DEPARTMENTCODE As String = "DEPARTMENTCODE"
		Public ISACTIVE As String = "ISACTIVE"
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
		Public LOCATIONTYPEID As String = "LOCATIONTYPEID"
		Public LOCATIONTYPENAME As String = "LOCATIONTYPENAME"
		Public SUPPLIERNAME As String = "SUPPLIERNAME"

	End Module

End Namespace
