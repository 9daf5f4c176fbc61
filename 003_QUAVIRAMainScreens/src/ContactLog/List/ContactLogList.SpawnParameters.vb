' Spawn parameters for the contact log list: both flags start as False, so a new instance reports
' neither a spawn call value nor a visible-filter spawn call value.
Imports CloudStreet.WinForms.Interfaces

Namespace ContactLog.List

    Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
