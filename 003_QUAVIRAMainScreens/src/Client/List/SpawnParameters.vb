Imports CloudStreet.WinForms.Interfaces

Namespace Client.List
  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Both flags start False. Nothing else is declared here, so this screen takes no values from
    ''' the caller that spawns it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


  End Class
End Namespace
