Imports CloudStreet.WinForms.Interfaces

Namespace BrokingBondedStock.List
  ''' <summary>
  ''' Carries only the two ISpawnParameters flags; both stay False unless whoever opens the screen
  ''' sets them.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


  End Class
End Namespace
