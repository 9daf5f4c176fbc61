' Spawn options for this list screen; both flags start False until the caller sets them.
Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Discontinuation.List

    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
