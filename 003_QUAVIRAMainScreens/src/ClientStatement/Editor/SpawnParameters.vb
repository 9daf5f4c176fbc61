' Carries the values passed when the editor is spawned.
Imports CloudStreet.WinForms.Interfaces

Namespace ClientStatement.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Constructor"
    Public Sub New()
        _HasSpawnCallValue = False
        _HasVisibleFilterSpawnCallValue = False
    End Sub
#End Region

#Region "Properties"
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' The flag is only ever raised here. Setting ClientID back to Nothing does not lower
            ' it, so once a value has been passed HasSpawnCallValue stays True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
