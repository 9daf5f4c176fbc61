Imports CloudStreet.WinForms.Interfaces

Namespace RemoteServer.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' The server to edit; Nothing adds a new one.
        ''' </summary>
        Public Property RemoteServerID As Integer?

    End Class

End Namespace
