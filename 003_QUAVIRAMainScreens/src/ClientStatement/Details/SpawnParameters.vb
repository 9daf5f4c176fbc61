' Carries the statement ID given when this details screen is spawned, and raises HasSpawnCallValue
' once a real ID is set.
Imports QUAVIRA.Common

Namespace ClientStatement.Details
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

  ''' <summary>
  ''' This class never sets this flag, so it stays False unless a caller assigns it.
  ''' </summary>
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ClientStatementID As Integer? = Nothing
  Public Property ClientStatementID As Integer?
    Get
      Return _ClientStatementID
    End Get
    Set(value As Integer?)
      _ClientStatementID = value
      ' Setting Nothing later leaves the flag True, because this setter only ever raises it.
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
