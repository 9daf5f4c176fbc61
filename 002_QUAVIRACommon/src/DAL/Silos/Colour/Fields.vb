' Column name strings for Colour result rows, each equal to its own name.
Namespace DAL.Silos.Colour

	Public Module Fields
		Public COLOURID As String = "COLOURID"
		Public COLOURNAME As String = "COLOURNAME"

	End Module

End Namespace
