' Names the ActionFilter result columns as plain string constants.
Namespace DAL.Silos.ActionFilter
	Public Module Fields
		Public ACTIONFILTERID As String = "ACTIONFILTERID"
		Public ACTIONFILTERNAME As String = "ACTIONFILTERNAME"
	End Module
End Namespace
