' Carries two flags exposed through the ISpawnParameters interface.
Namespace Location.List
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region " PROPERTIES "

    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region


#Region " CONSTRUCTORS "

    ''' <summary>
    ''' Explicitly sets both flags to False, which matches their Boolean defaults.
    ''' </summary>
    Public Sub New()

        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

    End Sub

#End Region

End Class
End Namespace
