' Names the single ProcID field as a shared, writable string.
Namespace DAL.Silos.DBWebCacheExpiry

Public Module Fields
	Public PROCID As String = "PROCID"
End Module

End Namespace
