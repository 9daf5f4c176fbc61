' Column names of the StocktakeType rows, each equal to its member name.
Namespace DAL.Silos.StocktakeType
Public Module Fields
	Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
	Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"

End Module
End Namespace
