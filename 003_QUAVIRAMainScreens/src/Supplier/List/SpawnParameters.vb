' Spawn parameters for the supplier list carry only the two interface flags, which start as False
' so callers must set them explicitly.
Namespace Supplier.List

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub



        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
