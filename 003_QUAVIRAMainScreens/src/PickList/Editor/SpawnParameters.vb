' Spawn parameters for the editor, implementing ISpawnParameters with both spawn call flags
' defaulting to False.
Imports CloudStreet.WinForms.Interfaces

Namespace PickList.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class
End Namespace
