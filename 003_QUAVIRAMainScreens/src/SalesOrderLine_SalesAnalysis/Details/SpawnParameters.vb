' Carries the optional client and date-range values a caller supplies when opening the
' sales-analysis details, and records in two flags whether any of them was given. Each setter
' stores its value and raises both flags when the value is not Nothing.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_SalesAnalysis.Details
Public Class SpawnParameters
   Implements ISpawnParameters

   ''' <summary>
   ''' The setters only ever set these flags to True. Assigning Nothing afterwards leaves them True,
   ''' so a flag reports that a value was supplied at some point, not that one is present now.
   ''' </summary>
   Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

   Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

   Private _ClientID As Integer? = Nothing
   Public Property ClientID As Integer?
      Get
         Return _ClientID
      End Get
      Set
         _ClientID = Value
         ' For example, setting ClientID to 42 sets both flags, and a later ClientID = Nothing
         ' keeps them set.
         If Value.HasValue Then HasSpawnCallValue = True
         If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

   Private _DateFrom As DateTime? = Nothing
   Public Property DateFrom As DateTime?
      Get
         Return _DateFrom
      End Get
      Set
         _DateFrom = Value
         If Value.HasValue Then HasSpawnCallValue = True
         If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

   Private _DateTo As DateTime? = Nothing
   Public Property DateTo As DateTime?
      Get
         Return _DateTo
      End Get
      Set
         _DateTo = Value
         If Value.HasValue Then HasSpawnCallValue = True
         If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

End Class
End Namespace
