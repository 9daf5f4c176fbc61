' Implements ISpawnParameters with two flags; the constructor sets both to False, and callers can
' change them afterwards through the public setters.
Imports QUAVIRA.Common.Extensions

Namespace ClientPriceGroupPrice.Details

    Public Class SpawnParameters

        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class

End Namespace
