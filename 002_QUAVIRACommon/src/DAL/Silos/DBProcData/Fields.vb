Namespace DAL.Silos.DBProcData

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CACHEEXPIRYMINS As String = "CACHEEXPIRYMINS"
		Public MAXROWS As String = "MAXROWS"
		Public PROCID As String = "PROCID"
		Public QUERYTIMEOUT As String = "QUERYTIMEOUT"

	End Module

End Namespace
