Namespace DAL.Silos.Currency

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CURRENCYCODE As String = "CURRENCYCODE"
		Public CURRENCYID As String = "CURRENCYID"
		Public EXCHANGERATE As String = "EXCHANGERATE"

	End Module

End Namespace
