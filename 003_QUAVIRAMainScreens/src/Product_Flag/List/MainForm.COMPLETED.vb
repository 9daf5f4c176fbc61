Namespace Product_Flag.List

  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags stay False unless a caller sets them.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False

  End Class

End Namespace
