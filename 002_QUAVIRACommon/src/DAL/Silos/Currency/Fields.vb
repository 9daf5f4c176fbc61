Namespace DAL.Silos.Currency

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CURRENCYCODE As String = "CURRENCYCODE"
		Public CURRENCYID As String = "CURRENCYID"
		Public EXCHANGERATE As String = "EXCHANGERATE"
		Public CURRENCYNAME As String = "CURRENCYNAME"
		Public SAGECURRENCY As String = "SAGECURRENCY"

	End Module

End Namespace
