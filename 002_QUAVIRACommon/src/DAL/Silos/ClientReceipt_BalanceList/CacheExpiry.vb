' Empty class with only a parameterless constructor and no state.
Namespace DAL.Silos.ClientReceipt_BalanceList
Public Class CacheExpiry

  Public Sub New()
  End Sub

End Class
End Namespace
