' Carries the two spawn flags that the screen framework's spawn parameter interface requires.
Namespace SupplierInvoice.List

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False, so a new instance reports neither spawn value until a caller
        ''' sets one.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
