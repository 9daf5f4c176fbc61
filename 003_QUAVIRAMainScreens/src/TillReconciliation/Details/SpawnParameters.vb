Imports QUAVIRA.Common

Namespace TillReconciliation.Details
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  ''' <summary>
  ''' This flag becomes True when TillReconciliationID is given a value. It can also be set
  ''' directly.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _TillReconciliationID As Integer? = Nothing
  Public Property TillReconciliationID As Integer?
    Get
      Return _TillReconciliationID
    End Get
    Set(value As Integer?)
      _TillReconciliationID = value
      ' Assigning Nothing stores Nothing but never clears the flag, so a flag set by an earlier ID
      ' stays True.
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
