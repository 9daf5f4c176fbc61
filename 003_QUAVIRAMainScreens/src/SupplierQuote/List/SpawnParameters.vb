' Carries the two spawn flags required by the ISpawnParameters interface for this list screen;
' both start False until a caller sets them.
Namespace SupplierQuote.List

    Public Class SpawnParameters

        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    End Class

End Namespace
