Namespace DAL.Silos.DBUserRole_MissingSQLRole

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public SQLROLENAME As String = "SQLROLENAME"

	End Module

End Namespace
