' Holds two interface flags, both False unless a caller sets them, that record whether a spawn
' call value and a visible-filter spawn call value were given.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Title.List

  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


#Region "State Properties"

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

  End Class

End Namespace
