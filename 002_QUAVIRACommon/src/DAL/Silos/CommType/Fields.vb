' Column name strings for CommType result rows, each equal to its own name.
Namespace DAL.Silos.CommType

	Public Module Fields
		Public COMMTYPEID As String = "COMMTYPEID"
		Public COMMTYPENAME As String = "COMMTYPENAME"

	End Module

End Namespace
