Namespace Supplier.List

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


        ''' <summary>
        ''' Both flags start False, so no spawn values apply unless a caller sets them.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub



        Public Property HasSpawnCallValue As Boolean
        Public Property HasVisibleFilterSpawnCallValue As Boolean

    End Class

End Namespace
