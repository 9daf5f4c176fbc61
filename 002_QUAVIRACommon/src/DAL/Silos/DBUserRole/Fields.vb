Namespace DAL.Silos.DBUserRole

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
		Public ISWEBSERVICEUSER As String = "ISWEBSERVICEUSER"
		Public ISWEBUSER As String = "ISWEBUSER"
		Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
		Public USERROLEID As String = "USERROLEID"
		Public USERROLENAME As String = "USERROLENAME"
		Public USERROLETYPEID As String = "USERROLETYPEID"

	End Module

End Namespace
